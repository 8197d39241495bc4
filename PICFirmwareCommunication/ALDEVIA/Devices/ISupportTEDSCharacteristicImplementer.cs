/*
 * Worker side of TEDS. It holds the raw bytes plus two BitArray properties, TedsBitArray and
 * TedsBitArrayNoChecksum, and receives its dependencies as arguments: a digital characteristic
 * implementer, setup callbacks passed as Action, and sampling-rate accessors. V1 auto-TEDS members
 * and a laser read sit beside the main ones.
 */
using System;
using System.Collections;

namespace ALDEVIA.Devices
{
    internal interface ISupportTEDSCharacteristicImplementer
    {
        byte[] TEDSData { get; set; }
        BitArray TedsBitArray { get; set; }
        BitArray TedsBitArrayNoChecksum { get; set; }

        byte[] GetTEDSData(byte highAddress, byte lowAddress);
        void SetTEDSData(byte pageNumber, byte blockNumber, byte[] data);

        int GetTEDSTemplate();
        bool TEDSIsConnected();
        bool GetAutoTEDS();
        void SetAutoTEDS(bool isSet, Action SetupTEDSIfAvailable, 
            IDigitalCharacteristicImplementer digitalAttributeBase);
        void SetAllTEDSData(IDigitalCharacteristicImplementer digitalAttributeBase,
            Action SetupTEDSIfAvailable);
        string GetTEDSSerialNumber();
        uint GetTEDSEngineeringUnit();
        double GetTEDSMaxCapacity();
        /// <summary>
        /// The setter arrives as Action&lt;int, string&gt;, the same shape as
        /// SetChannelXSamplingRate(int, string), while the current and possible rates arrive as
        /// plain strings. PostTEDSOperations takes the same setter, so the rate can be changed
        /// before and after TEDS work.
        /// </summary>
        void PreTEDSOperations(Action<int, string> SetChannelXSamplingRate, 
            string GetChannelXSamplingRate, string GetChannelXSamplingRatePossibleValues);
        void PostTEDSOperations(Action<int, string> SetChannelXSamplingRate);
        void ReloadTEDSData(string itemNumber, string proEliteItemNumber,
            IDigitalCharacteristicImplementer digitalAttributeBase, 
            Action generateAllTEDSData, Action loadTEDSConversionScaling);

        byte[] GetTEDSLaser(); 
        bool GetAutoTEDSV1();
        void SetAutoTEDSV1(bool isSet, Action setupTEDSIfAvailable, IDigitalCharacteristicImplementer digitalAttributeBase);
        void GenerateAllTEDSData();
    }
}
