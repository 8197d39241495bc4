/*
 * Abstract CommandBase subclass that declares nothing, so InitializeProperties stays abstract.
 */
using PICFirmwareCommunication.Command;

namespace PICFirmwareCommunication.IDCCommands.GetCommands
{
    internal abstract class GetDeviceBoardType : CommandBase
    {
    }
}
