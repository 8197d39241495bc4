/*
 * Maps encoder sampling rate codes 1 to 4 to rates from 1 to 1000.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class QTA144EncoderSamplingRateLUT: CommonLookUpTable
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
        /// Unknown keys read as "1". Unlike IHH505EncoderSamplingRateLUT, this class does not
        /// override the key default used for unknown values.
        /// </summary>
        protected override string DefaultValueIfKeyNotFound()
        {
            return "1";
        }
    }
}
