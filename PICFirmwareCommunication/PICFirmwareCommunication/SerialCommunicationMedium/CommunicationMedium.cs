/*
 * Base for transports. It declares a command-failure event and turns any status other than OK into
 * a DeviceCommunicationFailedException, which derived classes raise when a command may not fail.
 */
using ALDEVIA.Devices;
using PICFirmwareCommunication.CommonEnums;

namespace PICFirmwareCommunication.SerialCommunicationMedium
{
    abstract class CommunicationMedium
    {
        public event CommandFailedEventHandler CommandHasFailed;

        protected void EnsureStatusCodeOK(CommonEnums.CommonEnums.StatusCode finalStatusCode)
        {
            if (finalStatusCode != CommonEnums.CommonEnums.StatusCode.OK)
            {
                throw new DeviceCommunicationFailedException();
            }
        }

        public delegate void CommandFailedEventHandler(object sender, CommandFailedEventArgs e);

    }
}
