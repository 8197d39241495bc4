/*
 * Event data naming the command that failed, and only this assembly can construct it.
 */
using System;

namespace ALDEVIA.Devices
{
    public class CommandFailedEventArgs : EventArgs
    {
        internal CommandFailedEventArgs(String commandName) {
            CommandName = commandName;
        }

        public String CommandName { get; set; }
    }
}
