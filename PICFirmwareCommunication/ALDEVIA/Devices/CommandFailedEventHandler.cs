/*
 * Delegate for events passing a sender and CommandFailedEventArgs.
 */
using System;

namespace ALDEVIA.Devices {
    internal delegate void CommandFailedEventHandler(Object sender, CommandFailedEventArgs e);
}
