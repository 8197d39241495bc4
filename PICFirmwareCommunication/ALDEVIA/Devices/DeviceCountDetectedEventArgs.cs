/*
 * Event data reporting a detected device count, which only this assembly can set.
 */
using System;

namespace ALDEVIA.Devices
{
    public class DeviceCountDetectedEventArgs : EventArgs
    {
		public int Count { get; internal set; }
	}
}
