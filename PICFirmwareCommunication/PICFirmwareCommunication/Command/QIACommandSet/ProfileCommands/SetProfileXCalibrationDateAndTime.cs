/*
 * Builds the calibration date-and-time write, command 4/6. base.ToByteArray() makes the 12-byte
 * request with Profile as its argument, then six date bytes are written into it and the checksum
 * is redone.
 */
using System;
using System.Security.Cryptography;
using PICFirmwareCommunication.Checksum;

namespace PICFirmwareCommunication.Command.QIACommandSet.ProfileCommands
{
    /// <summary>
    /// This will set the profile < x > calibration date and time
    /// </summary>
    internal class SetProfileXCalibrationDateAndTime : CommandBase, ISupportProfile
    {
        public byte Profile { get; set; }
        public DateTime DateString { get; set; }

        public override void InitializeProperties()
        {
            _commandHigh = 4;
            _commandLow = 6;
            SendSize =  12;
            ReceiveSize = 5;
            PayloadSize = 6;
            ArgumentSize = 1;
        }

        public override byte[] ToByteArray()
        {
            _arguementData[0] = Profile;
            byte [] returnValue = base.ToByteArray();
            string Year =  DateString.Year.ToString();
            // Keeps the last two digits, so a year ending in 07 gives byte 7; the year must be at
            // least 10, or Substring throws.
            Year = Year.Substring(Year.Length - 2);

            // Indices 5 to 10 take month, day, year, hour, minute and second, which are the six
            // payload bytes.
            returnValue[5] = (byte)DateString.Month;
            returnValue[6] = (byte)DateString.Day;
            returnValue[7] = byte.Parse(Year);
            returnValue[8] = (byte) DateString.Hour;
            returnValue[9] = (byte)DateString.Minute;
            returnValue[10] = (byte)DateString.Second;

            // Redone because the date bytes changed the array after base.ToByteArray() returned;
            // it is stored in index 11, the last byte.
            byte checksum = ChecksumOperations.ConvertChecksumToValidByte(ChecksumOperations.CalculateChecksum(returnValue));
            returnValue[SendSize-1] = checksum;
            return returnValue;
        
        }
    }
}
