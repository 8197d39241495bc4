/*
 * Device model codes with gaps: 1, 6 and 13 to 15 have no member, and Undefined is 17.
 */
namespace ALDEVIA.CommonEnums {
    internal enum FUTEKUSBModelNumberEnums {
        USB100=0,
        USB210=2,
        USB220=3,
        USB230=4,
        IHH500=5,
        USB320=7,
        USB410=8,
        USB240=9,
        IPM650=10,
        USB520=11,
        USB215=12,
        IDA100=16,
        Undefined=17
    }
}
