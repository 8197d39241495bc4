/*
 * Maps DAC output range codes to range text and, through GetMaxVoltage, to the upper limit of each
 * range as an integer. Code 4 has no entry, and 255 repeats the text of code 0.
 */
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class DACOutputRangeLUT: CommonLookUpTable
    {
        protected override Dictionary<int, string> CreateEntries()
        {
            return new Dictionary<int, string>
            {
                { 0, "0V - 5V" },
                { 1, "0V - 10V" },
                { 2, "+/- 5V" },
                { 3, "+/- 10V" },
                { 5, "4mA - 20mA"},
                { 6, "0mA - 20mA"},
                { 7, "0mA - 24mA"},
                { 255, "0V - 5V" }
            };
        }

        /// <summary>
        /// Returns the top end of the range for a code. For the current ranges, codes 5 to 7, the
        /// number is the milliamp limit, so 5 gives 20 and 7 gives 24.
        /// </summary>
        public int GetMaxVoltage(int key)
        {
            // Starting at 5 means that code 4, code 255 and any other unlisted code return 5. This
            // matches the "0V - 5V" text of code 255.
            int value = 5;
            switch (key)
            {
                case 0:
                    value = 5;
                    break;
                case 1:
                    value = 10;
                    break;
                case 2:
                    value = 5;
                    break;
                case 3:
                    value = 10;
                    break;
                case 5:
                    value = 20;
                    break;
                case 6:
                    value = 20;
                    break;
                case 7:
                    value = 24;
                    break;
                default:
                    break;
            }

            return value;
        }
    }
}
