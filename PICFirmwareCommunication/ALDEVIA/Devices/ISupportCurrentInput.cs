/*
 * Public contract for a current-input value, read and set as a string per channel or per profile,
 * with a channel change event and a settable lookup table.
 */
using System;
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices
{
    public interface ISupportCurrentInput
    {
        event EventHandler<CurrentInputChangedEventArgs> ChannelXCurrentInputChanged;

        string GetChannelXCurrentInput(int channel);
        void SetChannelXCurrentInput(int channel, string currentInput);

        string GetProfileXCurrentInput(int profile);
        void SetProfileXCurrentInput(int profile, string currentInput);

        CommonLookUpTable currentInputLUT { get; set; }
    }
}
