/*
 * Worker side of encoder reading. Each member takes the lookup table as an argument, and
 * GetRPMandAngle returns the same EncoderReadingModel type as the public GetEncoderReadings.
 */
using ALDEVIA.Models.Encoder;
using ALDEVIA.LookUpTables;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    internal interface ISupportEncoderReadingCharacteristicImplementer
    {
        EncoderReadingModel GetRPMandAngle(CommonLookUpTable lut);
        string GetChannelXEncoderSamplingRate(int channelNumber, CommonLookUpTable lut);
        void SetChannelXEncoderSamplingRate(int channelNumber, string samplingRate, CommonLookUpTable lut);
        List<string> GetPossibleEncoderSamplingRateValues(CommonLookUpTable lut);
    }
}
