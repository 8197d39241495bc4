/*
 * Month codes start at 0x01 for January; October to December use 0x10, 0x11 and 0x12.
 */
namespace ALDEVIA.CommonEnums {
    public enum IHH505MonthEnum {
        Jan=0x01,
        Feb=0x02,
        Mar=0x03,
        Apr=0x04,
        May=0x05,
        Jun=0x06,
        Jul=0x07,
        Aug=0x08,
        Sep=0x09,
        Oct=0x10,
        Nov=0x11,
        Dec=0x12
    }
}
