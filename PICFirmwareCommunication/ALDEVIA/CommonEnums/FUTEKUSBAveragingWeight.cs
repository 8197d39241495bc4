/*
 * Eight averaging codes, 0 to 7, whose names run from 2 to 256 samples per second.
 */
namespace ALDEVIA.CommonEnums {
    internal enum FUTEKUSBAveragingWeight {
        SamplesPerSecond_2 = 0,
        SamplesPerSecond_4,
        SamplesPerSecond_8,
        SamplesPerSecond_16,
        SamplesPerSecond_32,
        SamplesPerSecond_64,
        SamplesPerSecond_128,
        SamplesPerSecond_256
    }
}
