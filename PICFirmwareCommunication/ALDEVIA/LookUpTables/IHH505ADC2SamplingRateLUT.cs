/*
 * Maps ADC2 sampling rate codes, which step by 64, to rate text. The keys and defaults match
 * DeviceUSB225ADC2SamplingRateLUT.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class IHH505ADC2SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "10" },
                { 64, "100" },
                { 128, "400" },
                { 192, "800" },
                { 255, "10" }
            };
        }

        /// <summary>
        /// Unknown keys read as "10", the rate of codes 0 and 255.
        /// </summary>
        protected override string DefaultValueIfKeyNotFound()
        {
            return "10";
        }

        /// <summary>
        /// Unknown values map to 255, which is itself a key that reads back as "10".
        /// </summary>
        protected override int DefaultKeyIfValueNotFound()
        {
            return 255;
        }
    }
}
