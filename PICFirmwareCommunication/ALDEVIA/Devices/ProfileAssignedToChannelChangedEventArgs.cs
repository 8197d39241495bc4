using System;

namespace ALDEVIA.Devices
{
    public class ProfileAssignedToChannelChangedEventArgs : System.EventArgs
    {
		/// <summary>
		/// Reports the new profile assigned to a channel; both values are fixed once the object is
		/// built.
		/// </summary>
		internal ProfileAssignedToChannelChangedEventArgs(int channelNumber, int profileNumber)
		{
			ChannelNumber = channelNumber;
			ProfileNumber = profileNumber;
		}

		/// <summary>
		/// Gets the changed channels's number
		/// </summary>
		public int ChannelNumber { get; }

		/// <summary>
		/// Gets the changed channels's selected profile number
		/// </summary>
		public int ProfileNumber { get; }
	}
}
