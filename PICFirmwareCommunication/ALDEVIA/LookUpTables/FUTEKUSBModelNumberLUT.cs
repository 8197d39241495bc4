/*
 * Converts between model numbers given as enum names and their integer codes, without the shared
 * table base.
 */
using ALDEVIA.CommonEnums;
using System;
using System.Collections.Generic;

namespace ALDEVIA.LookUpTables
{
    class FUTEKUSBModelNumberLUT
    {
        public object DetermineKeyFromValue(object value)
        {
            FUTEKUSBModelNumberEnums valueEnum;
            // The parse result is ignored, so unparseable text returns 0, the enum default.
            Enum.TryParse(value.ToString(), out valueEnum);
            return (int)valueEnum;
        }

        public object DetermineValueFromKey(object key)
        {
            return (FUTEKUSBModelNumberEnums)((int)key);
        }

        public List<String> GetPossibleValues()
        {
            return new List<string>() { };
        }
    }
}
