/*
 * Turns payload bytes into text by mapping each nonzero byte to the character with that code and
 * dropping zero bytes. ConvertValue reads the payload that sits just before the trailing checksum
 * byte, while ConvertValueResponseIsPayload treats the whole array as payload.
 */
using System;

namespace PICFirmwareCommunication.PayLoadConversion
{
    class HexToAsciiStringConverter : PayloadValueConverter
    {
        public override object ConvertValue(byte[] responseData, int payloadSize)
        {
            var commBufferSize = responseData.Length;
            int byteCount = 1;//remove the checksum of the end of the response package
            // Despite its name, this is the payload's start index. For example, length 8 with
            // payload 5 starts at index 2 and stops before index 7.
            var returnValue = commBufferSize - payloadSize - byteCount;

            string returnString = string.Empty;

            for (int dataIndex = returnValue; dataIndex < commBufferSize - byteCount; dataIndex++)
            {
                // Going through the byte's string form yields its numeric value, from 0 to 255.
                var currentValue = int.Parse(responseData[dataIndex].ToString());

                //ascii value 0 is not a visible character
                if(currentValue > 0)
                {                    
                    returnString += Convert.ToChar(currentValue).ToString();
                }
            }
            
            return returnString;
        }

        public override object ConvertValueResponseIsPayload(byte[] responseData)
        {
            var commBufferSize = responseData.Length;

            string returnString = string.Empty;

            for (int dataIndex = 0; dataIndex < commBufferSize; dataIndex++)
            {
                var currentValue = int.Parse(responseData[dataIndex].ToString());

                //ascii value 0 is not a visible character
                if (currentValue > 0)
                {
                    returnString += Convert.ToChar(currentValue).ToString();
                }
            }

            return returnString;
        }
    }
}
