/*
 * Groups the status codes that command execution reports and the two outcomes of a packet checksum
 * check, nested inside an abstract holder class.
 */
namespace PICFirmwareCommunication.CommonEnums
{
    internal abstract class CommonEnums
    {
        internal enum StatusCode
        {
            OK,
            InvalidPacket,
            InvalidReturnPacket,
            InvalidCommand,
            InvalidDeviceHandle,
            DeviceNotFound,
            Unassigned,
            OtherError
        }

        internal enum ChecksumResult
        {
            ValidPacket,
            InvalidPacket
        }
    }
}
