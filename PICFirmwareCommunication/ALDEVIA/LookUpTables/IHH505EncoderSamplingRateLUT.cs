/*
 * Maps encoder sampling rate codes 1 to 4 to decade steps from 1 to 1000.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    public class IHH505EncoderSamplingRateLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
                {
                    { 1, "1" },
                    { 2, "10" },
                    { 3, "100" },
                    { 4, "1000" }
                };
        }

        /// <summary>
        /// Unknown keys, including 0 and 255, read as "1", the same text as code 1.
        /// </summary>
        protected override string DefaultValueIfKeyNotFound()
        {
            return "1";
        }

        /// <summary>
        /// The returned 255 is not itself a key in this table.
        /// </summary>
        protected override int DefaultKeyIfValueNotFound()
        {
            return 255;
        }
    }
}
