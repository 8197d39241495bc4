/*
 * Weekday codes for SetSystemDateSettings, from Sunday as 0x01 to Saturday as 0x07.
 */
namespace ALDEVIA.CommonEnums {
    public enum IHH505WeekDayEnum {
        Sun = 0x01,
        Mon = 0x02,
        Tue = 0x03,
        Wed = 0x04,
        Thur = 0x05,
        Fri = 0x06,
        Sat = 0x07,
    }
}
