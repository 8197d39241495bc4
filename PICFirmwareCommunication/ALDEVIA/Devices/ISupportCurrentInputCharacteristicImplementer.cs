/*
 * Worker counterpart of ISupportCurrentInput. Each method takes the lookup table as an argument
 * instead of a property, and the channel setter also takes a profile number.
 */
using System;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    interface ISupportCurrentInputCharacteristicImplementer
    {
        event EventHandler<CurrentInputChangedEventArgs> ChannelXCurrentInputChanged;

        string GetChannelXCurrentInput(int channel, CommonLookUpTable lut);
        void SetChannelXCurrentInput(int channel, int profile, string currentInput, CommonLookUpTable lut);

        string GetProfileXCurrentInput(int profile, CommonLookUpTable lut);
        void SetProfileXCurrentInput(int channel, string currentInput, CommonLookUpTable lut);
    }
}
