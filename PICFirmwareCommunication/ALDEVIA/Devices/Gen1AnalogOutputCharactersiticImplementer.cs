/*
 * Maps a profile's offset and span output ranges between display strings and the integer keys the
 * device uses. Each getter reads a key from the device and decodes it through its table. Each
 * setter encodes the string through the matching table and then writes the key. Offset and span
 * use separate tables.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class Gen1AnalogOutputCharactersiticImplementer : CharacteristicImplementer, IAnalogOutputRangeImplementer
    {
        internal Gen1AnalogOutputCharactersiticImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] pcms) : base(dci, pcms) { }

        /// <summary>
        /// Neither table has a default value and the constructor does not set them, so both must be
        /// assigned before any get or set call.
        /// </summary>
        public CommonLookUpTable SpanOutputRangeLUT { get; set; }
        public CommonLookUpTable OffsetOutputRangeLUT { get; set; }

        public string GetProfileXOffsetOutputRange(int profileNumber)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            int offsetOutputRange = gen1Dci.GetProfileXOffsetOutputRange(profileNumber);
            return OffsetOutputRangeLUT.DetermineValueFromKey(offsetOutputRange);
        }

        public string GetProfileXSpanOutputRange(int profileNumber)
        {
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            int spanOutputRange = gen1Dci.GetProfileXSpanOutputRange(profileNumber);
            return SpanOutputRangeLUT.DetermineValueFromKey(spanOutputRange);
        }

        public void SetProfileXOffsetOutputRange(int profileNumber, string offsetRange)
        {
            // The key is resolved first, so the device is contacted only after the translation has
            // run.
            int keyToSet = OffsetOutputRangeLUT.DetermineKeyFromValue(offsetRange);
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXOffsetOutputRange(profileNumber, keyToSet);
        }

        public void SetProfileXSpanOutputRange(int profileNumber, string spanRange)
        {
            int keyToSet = SpanOutputRangeLUT.DetermineKeyFromValue(spanRange);
            var gen1Dci = DCI as IFirmwareVersion2CommunicationInterface;
            gen1Dci.SetProfileXSpanOutputRange(profileNumber, keyToSet);
        }
    }
}
