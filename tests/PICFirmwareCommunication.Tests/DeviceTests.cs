/*
 * Checks that a device built by CreateDeviceType re-raises its communication interface's
 * disconnect with itself, not the interface, as the sender.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.Devices;
using Xunit;

namespace PICFirmwareCommunication.Tests
{
    public class DeviceTests
    {
        private class UnpluggableInterface : MockFirmwareVersion2CommunicationInterface
        {
            internal UnpluggableInterface() : base(0) { ModelNumber = "USB225"; }

            /// <summary>
            /// Gives the test a way to call RaiseDeviceDisconnected, as if the interface had lost
            /// the device.
            /// </summary>
            internal void Unplug() => RaiseDeviceDisconnected();
        }

        [Fact]
        public void ForwardsTheInterfacesDisconnectWithTheDeviceAsSender()
        {
            var dci = new UnpluggableInterface();
            var device = dci.CreateDeviceType();
            object sender = null;
            device.DeviceHasBeenDisconnected += (s, e) => sender = s;

            dci.Unplug();

            Assert.Same(device, sender);
        }
    }
}
