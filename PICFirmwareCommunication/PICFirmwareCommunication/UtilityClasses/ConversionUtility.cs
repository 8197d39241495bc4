/*
 * Static helpers for BCD packing, culture-invariant type conversion and per-type default values.
 */
using System;
using System.Globalization;

namespace PICFirmwareCommunication.UtilityClasses
{
    static class ConversionUtility
    {
        public static byte hex2bcd(byte val)
        {
            byte divisor = 10;

            // Puts the tens digit in the high nibble and the units digit in the low nibble, so 45
            // becomes 0x45. Values above 99 have no two-digit form; 123 yields 0xC3.
            return (byte)(((val / divisor) << 4) + (val % divisor));
        }

        public static T SafeConvertLocalized<T>(object value)
        {            
            // InvariantCulture makes conversions independent of the host's regional settings, so
            // "1.5" converts the same way everywhere.
            return (T)Convert.ChangeType(value, typeof(T), CultureInfo.InvariantCulture);
        }

        private static int DEFAULT_INT { get; } = -1;

        private static uint DEFAULT_UINT { get; } = 0;

        private static string DEFAULT_STRING { get; } = string.Empty;

        private static bool DEFAULT_BOOL { get; } = false;

        /// <summary>
        /// Maps uint, int, string and bool to defaults of 0, -1, empty and false; any other type
        /// gets null.
        /// </summary>
        private static object DetermineDefaultValue<T>()
        {
            object defaultValue = null;

            if (typeof(T) == typeof(uint))
            {
                defaultValue = DEFAULT_UINT;
            }
            else if (typeof(T) == typeof(int))
            {
                defaultValue = DEFAULT_INT;
            }
            else if (typeof(T) == typeof(string))
            {
                defaultValue = DEFAULT_STRING;
            }
            else if (typeof(T) == typeof(bool))
            {
                defaultValue = DEFAULT_BOOL;
            }

            return defaultValue;
        }
    }
}
