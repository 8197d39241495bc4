/*
 * Span and offset output ranges per profile, exchanged as strings, alongside a settable lookup
 * table for each range.
 */
using ALDEVIA.LookUpTables;

namespace ALDEVIA.Devices {
    internal interface IAnalogOutputRangeImplementer {
        CommonLookUpTable SpanOutputRangeLUT { get; set; }
        CommonLookUpTable OffsetOutputRangeLUT { get; set; }

        string GetProfileXSpanOutputRange(int profileNumber);
        string GetProfileXOffsetOutputRange(int profileNumber);
        void SetProfileXSpanOutputRange(int profileNumber, string spanRange);
        void SetProfileXOffsetOutputRange(int profileNumber, string offsetRange);
    }
}
