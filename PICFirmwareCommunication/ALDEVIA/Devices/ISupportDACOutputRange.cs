/*
 * Public contract for DAC output. A global on/off state is set by an int and read back as a bool,
 * a range is held as a string per channel or profile, and there is an event for each kind of
 * change.
 */
using System;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    public interface ISupportDACOutputRange
    {
        event EventHandler DACOutputStateChanged;
        event EventHandler<ChannelXDACOutputRangeChangedEventArgs> ChannelXDACOutputRangeChanged;

        string GetChannelXDACOutputRange(int channel);
        string GetProfileXDACOutputRange(int profile);
        bool DACOutputIsEnabled();

        void SetDACOutputState(int state);
        void SetChannelXDACOutputRange(int channel, string outputRange);
        void SetProfileXDACOutputRange(int profile, string outputRange);

        CommonLookUpTable DACOutputRangeLUT { get; set; }
    }
}
