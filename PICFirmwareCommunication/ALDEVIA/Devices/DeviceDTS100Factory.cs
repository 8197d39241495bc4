/*
 * Adds nothing to Gen1DeviceFactory; every behavior, including the per-channel profile models, is
 * inherited unchanged.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    internal class DeviceDTS100Factory: Gen1DeviceFactory
    {
        internal DeviceDTS100Factory(DeviceCommunicationInterface dci) : base(dci) { }
    }
}
