/*
 * Adds a string extension that collects the start index of every non-overlapping occurrence of a
 * substring.
 */
using System;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    internal static class CustomExtensions
    {
        public static List<int> AllIndexesOf(this string str, string value)
        {
            // An empty value would match at every index without advancing, so the loop would never
            // end.
            if (string.IsNullOrEmpty(value))
            {
                throw new ArgumentException("the string to find may not be empty", "value");
            }

            List<int> indexes = new List<int>();
            int index = 0;
            while (true)
            {
                index = str.IndexOf(value, index);
                if (index == -1)
                {
                    return indexes;
                }

                indexes.Add(index);
                // Jumping past the whole match keeps results non-overlapping: "aaaa" searched for
                // "aa" gives 0 and 2.
                index += value.Length;
            }
        }
    }
}
