/*
 * Averaging state and weight, each gettable and settable by profile number or by channel number,
 * all as plain ints with no enum restricting values.
 */
namespace ALDEVIA.Devices {
    internal interface ISupportAveraging {
        int GetProfileXAveragingState(int profileNumber);
        int GetChannelXAveragingState(int channelNumber);
        int GetProfileXAveragingWeight(int profileNumber);
        int GetChannelXAveragingWeight(int channelNumber);
        void SetProfileXAveragingState(int profileNumber, int state);
        void SetChannelXAveragingState(int channelNumber, int state);
        void SetProfileXAveragingWeight(int profileNumber, int weight);
        void SetChannelXAveragingWeight(int channelNumber, int weight);
    }
}
