/*
 * Public span and offset output ranges as strings, by channel or by profile, with read-only lookup
 * tables; IAnalogOutputRangeImplementer has only the profile forms and settable tables.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices {
    public interface ISupportAnalogOutputRange {
        CommonLookUpTable SpanRangeLUT { get; }
        CommonLookUpTable OffsetRangeLUT { get; }

        string GetChannelXSpanOutputRange(int channel);
        string GetChannelXOffsetOutputRange(int channel);
        void SetChannelXOffsetOutputRange(int channel, string offsetRange);
        void SetChannelXSpanOutputRange(int channel, string spanRange);
        string GetProfileXSpanOutputRange(int profile);
        string GetProfileXOffsetOutputRange(int profile);
        void SetProfileXOffsetOutputRange(int profile, string offsetRange);
        void SetProfileXSpanOutputRange(int profile, string spanRange);
    }
}
