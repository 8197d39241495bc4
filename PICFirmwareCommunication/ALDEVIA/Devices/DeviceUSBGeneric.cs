/*
 * Base for the USB devices, adding streaming, gain and EEPROM-backup support on top of
 * Gen0DeviceBase. Streaming always works on profile 0: PreStreamingOperations prepares the device,
 * GetStreamingData fetches one batch of raw text, and GetStreamingDataConverted runs that text
 * through the converter built by GetStreamDataConverter from profile 0's calibration model. Gain
 * and EEPROM-backup calls are delegated to implementer objects created by the factory from
 * ProfileCalibrationModels.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.Devices.DeviceCharacteristicsInterfaces;
using ALDEVIA.LookUpTables;
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading.Tasks;

namespace ALDEVIA.Devices
{
    internal class DeviceUSBGeneric : Gen0DeviceBase, ISupportStreaming, ISupportGain, ISupportEEPROMBackup
    {
        public CommonLookUpTable GetGainLUT
        {
            get { return GainCharacteristicImplementer.GetGainLUT; }
        }

        /// <summary>
        /// Both implementers are set only by the three-argument constructor; after the factory-only
        /// constructor they stay null until assigned, and every gain or EEPROM member would throw
        /// NullReferenceException.
        /// </summary>
        internal ISupportGainCharacterisitcImplementer GainCharacteristicImplementer { get; set; }
        internal IEEPROMBackupPageImplementer EEPROMBackupImplementer { get; set; }

        public override int PossileAmountOfDecimalPoints
        {
            get { return 5; }
        }

        public CommonLookUpTable SetGainLUT
        {
            get { return GainCharacteristicImplementer.SetGainLUT; }
        }

        internal DeviceUSBGeneric(DeviceUSBGenericFactory factory)
         : base(factory)
        {
        }
        /// <summary>
        /// The implementers are created from ProfileCalibrationModels, which is read after the base
        /// constructor has run.
        /// </summary>
        internal DeviceUSBGeneric(DeviceUSBGenericFactory factory, string serialNumber, string ModelNumber) : base(factory, serialNumber, ModelNumber)
        {
            GainCharacteristicImplementer = factory.CreateGainCharacteristicImplementer(ProfileCalibrationModels);
            EEPROMBackupImplementer = factory.CreateEEPROMBackupImplementor(ProfileCalibrationModels);

        }

        public void PreStreamingOperations(object[] args = null)
        {
            ((IGen0DeviceCommunicationInterface)DCI).PreStreamingLogic(0);
        }

        public object GetStreamingData(object[] args = null)
        {
            return ((IGen0USBDeviceCommunicationInterface)DCI).GetStreamingDataForProfileX(0);
        }

        /// <summary>
        /// Runs the synchronous preparation on the thread pool; exceptions surface when the
        /// returned Task is awaited.
        /// </summary>
        public Task PreStreamingOperationsAsync(object[] args = null)
        {
            return Task.Run(() => PreStreamingOperations(args));
        }

        /// <summary>
        /// Converts one fast data request through the profile 0 converter.
        /// </summary>
        public StreamDataPoint[] GetStreamingDataConverted(object[] args = null)
        {
            // The raw data must be a string, or the cast throws InvalidCastException; it is
            // encoded as ASCII, so characters above 127 become '?'.
            var rawData = Encoding.ASCII.GetBytes((string)GetStreamingData(args));
            // Builds a converter with null file paths and hands it a single tuple stamped with the
            // current local time, so each call parses exactly one batch.
            return GetStreamDataConverter(null, null)
                .RunDataCollectionParsingLogic(new List<Tuple<string, byte[]>>() { new Tuple<string, byte[]>(DateTime.Now.ToString(), rawData) })
                .ToArray();
        }

        public void PostStreamingOperations(object[] arg = null)
        {
        }

        /// <summary>
        /// Each fast data request returns all its samples, so nothing is left over.
        /// </summary>
        public void PostStreamingOperations(ref byte[] remainingStreamData)
        {
            remainingStreamData = new byte[0];
        }

        public SetCommandResult SetDecimalPoint(int profileNumber, int decimalPoint)
        {
            // The profile number is cast to a byte, keeping only its low eight bits.
            int actualProfileNumber = TranslateChannelNumberToProfileNumber(profileNumber);
            return ((Gen0USBDeviceCommunicationInterface)this.DCI).SetDecimalPoint((byte)actualProfileNumber, decimalPoint);
        }
        public int GetDecimalPoint(int profileNumber)
        {
            int actualProfileNumber = TranslateChannelNumberToProfileNumber(profileNumber);
            return ((Gen0USBDeviceCommunicationInterface)this.DCI).GetDecimalPoint((byte)actualProfileNumber);
        }

        public void SetProfileXBridgeResistance(int profileNumber, int bridgeResistance)
        {
            int actualProfileNumber = TranslateChannelNumberToProfileNumber(profileNumber);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetBridgeResistance(profileNumber, bridgeResistance);
        }

        public int GetProfileXBridgeResistance(int profileNumber)
        {
            int actualProfileNumber = TranslateChannelNumberToProfileNumber(profileNumber);
            return ((Gen0USBDeviceCommunicationInterface)DCI).GetBridgeResistance(profileNumber);
        }

        public void SetProfileXSensitivity(int profileNumber, int sensitivity)
        {
            int actualProfileNumber = TranslateChannelNumberToProfileNumber(profileNumber);
            ((Gen0USBDeviceCommunicationInterface)DCI).SetSensitivity(profileNumber, sensitivity);
        }

        public int GetProfileXSensitivity(int profileNumber)
        {
            int actualProfileNumber = TranslateChannelNumberToProfileNumber(profileNumber);
            return ((Gen0USBDeviceCommunicationInterface)DCI).GetSensitivity(profileNumber);
        }

        public StreamDataConverter GetStreamDataConverter(string rawDataFilePath, string convertedDataFilePath)
        {
            // The as casts yield null if profile 0's model is not digital or its conversion
            // service is not NonLinearizationConversion; the first case throws
            // NullReferenceException on the next statement, the second passes null to the
            // converter.
            var digitalProfileCalibrationModel =
            GetProfileCalibrationModel<ProfileCalibrationModel>(0) as ISupportDigitalProfileCalibrationModel;

            return new USBGenericStreamDataConverter(rawDataFilePath,
                                                convertedDataFilePath,
                                                0,
                                                digitalProfileCalibrationModel.ADCConversionService as
                                                NonLinearizationConversion);

        }

        public void ResetBoard()
        {
            ((Gen0USBDeviceCommunicationInterface)DCI).ResetBoard();
        }

        #region implementation of Gain Characteristic

        /// <summary>
        /// Passes channelNumber to the implementer unchanged, so it behaves exactly like
        /// GetProfileXGain.
        /// </summary>
        public string GetChannelXGain(int channelNumber)
        {
            return GainCharacteristicImplementer.GetProfileXGain(channelNumber);
        }

        public void SetChannelXGain(int channelNumber, string value)
        {
            GainCharacteristicImplementer.SetProfileXGain(channelNumber, value);
        }

        /// <summary>
        /// Lists the entries of SetGainLUT, the table used when writing gain.
        /// </summary>
        public List<string> GetAllGainPossibleValues()
        {
            return GainCharacteristicImplementer.SetGainLUT.GetEntryValues();
        }
        #endregion

        public void SetProfileXEEPROMBackupPage(int profileNumber, string backupPage)
        {
            EEPROMBackupImplementer.SetProfileXEEPROMBackupPage(profileNumber, backupPage);
        }

        /// <summary>
        /// Returns the third entry of the page table; a table with fewer than three entries throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public string GetSuggestedDefaultEEPROMBackupPage()
        {
            return GetAllEEPROMPageBackupValues()[2];
        }

        public List<string> GetAllEEPROMPageBackupValues()
        {
            return EEPROMBackupImplementer.EEPROMPageLUT.GetEntryValues();
        }

        public string GetProfileXGain(int profileNumber)
        {
            return GainCharacteristicImplementer.GetProfileXGain(profileNumber);
        }

        public void SetProfileXGain(int profileNumber, string value)
        {
            GainCharacteristicImplementer.SetProfileXGain(profileNumber, value);
        }
    }
}
