/*
 * Worker counterpart of ISupportDACOutputRange with the same events and on/off members. The range
 * getters and setters take the lookup table as an argument, and the channel setter also takes the
 * profile to write.
 */
using System;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    interface ISupportDACOutputRangeCharacteristicImplementer
    {
        event EventHandler DACOutputStateChanged;
        event EventHandler<ChannelXDACOutputRangeChangedEventArgs> ChannelXDACOutputRangeChanged;

        string GetChannelXDACOutputRange(int channel, CommonLookUpTable lut);
        string GetProfileXDACOutputRange(int profile, CommonLookUpTable lut);
     
        bool DACOutputIsEnabled();

        void SetDACOutputState(int state);
        void SetChannelXDACOutputRange(int channel, int profile, string outputRange, CommonLookUpTable lut);
        void SetProfileXDACOutputRange(int profile, string outputRange, CommonLookUpTable lut);
    }
}
