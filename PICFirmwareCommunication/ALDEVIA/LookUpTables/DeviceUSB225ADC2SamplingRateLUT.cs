/*
 * Maps ADC2 sampling rate codes, which step by 64, to rate text. Unknown keys fall back to "10",
 * and unknown values fall back to key 255.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class DeviceUSB225ADC2SamplingRateLUT : CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
                {
                    { 0, "10" },
                    { 64, "100" },
                    { 128, "400" },
                    { 192, "800" },
                    { 255, "10" },
                };
        }
        /// <summary>
        /// Matches the text of codes 0 and 255.
        /// </summary>
        protected override string DefaultValueIfKeyNotFound()
        {
            return "10";
        }
        /// <summary>
        /// 255 is a key in this table, and it maps back to "10".
        /// </summary>
        protected override int DefaultKeyIfValueNotFound()
        {
            return 255;
        }
    }
}
