using System.Xml.Serialization;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Represents what a calibration profile model should have as it's super most set/gets
    /// </summary>
	public class ProfileCalibrationModel
	{
		/// <summary>
		/// ChannelNumber is nullable, but this constructor always gives it a value.
		/// </summary>
		internal ProfileCalibrationModel(int profileNumber, int channelNumber)
        {
            ProfileNumber = profileNumber;
            ChannelNumber = channelNumber;
        }

		private int _profileNumber;
		public int ProfileNumber
		{
			get
			{
				return _profileNumber;
			}
			set
			{
				_profileNumber = value;
			}
		}

		/// <summary>
		/// Private setter, so the channel is fixed at construction, while the profile number can be
		/// changed later.
		/// </summary>
		public int? ChannelNumber { get; private set; }
	}
}
