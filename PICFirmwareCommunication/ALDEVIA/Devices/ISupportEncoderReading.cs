/*
 * Public contract for an encoder channel. It covers enable state, a string sampling rate with its
 * possible values, PPR, synchronization mode, and a combined reading from GetEncoderReadings,
 * which takes no channel argument.
 */
using ALDEVIA.Models.Encoder;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    public interface ISupportEncoderReading
    {
        EncoderReadingModel GetEncoderReadings();
        string GetChannelXEncoderSamplingRate(int channel);
        void SetChannelXEncoderSamplingRate(int channel, string samplingRate);
        void SetChannelXEncoderState(int channel, bool doEnable);
        bool ChannnelXEncoderIsEnabled(int channel);
        uint GetChannelXEncoderPPR(int channelNumber);
        EncoderSynchronization GetChannelXEncoderSynchronization(int channelNumber);
        void SetChannelXEncoderSynchronization(int channelNumber, EncoderSynchronization mode);
        List<string> GetPossibleEncoderSamplingRateValues();
    }
}
