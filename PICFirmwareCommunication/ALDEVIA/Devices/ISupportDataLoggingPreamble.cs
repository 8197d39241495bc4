/*
 * Read-only view of a data-logging preamble in which each trailing comment closes a group: status,
 * date, time, config, sensor info and encoder. Notes is the only writable member. Date and time
 * appear both as ready strings (LogDate, LogTime) and as raw byte fields, and IsMilitaryTime and
 * IsPm are byte flags rather than bool. The loading-point count is its own byte, separate from the
 * two arrays.
 */
using ALDEVIA.CommonEnums;

namespace ALDEVIA.Devices
{
    public interface ISupportDataLoggingPreamble
    {
        byte LogNoteIndex { get; }
        IHH505StatusEnum Status { get; }  //STATUS
        string LogDate { get; }
        byte Month { get; }
        IHH505WeekDayEnum Weekday { get; }
        byte DayOfMonth { get; }
        byte Year { get; }  //DATE
        byte IsMilitaryTime { get; }
        byte IsPm { get; }
        string LogTime { get; }
        byte Hour { get; }
        byte Minute { get; }
        byte Second { get; }  //TIME
        IHH505Source DataSource { get; }
        IHH505DataRates DataRate { get; }
        IHH505WordSize WordSize { get; }
        uint Length { get; }
        byte SyncronizationTag { get; }  //CONFIG
        uint SensorSerialNumber { get; }
        string SensorModelNumber { get; }
        string SensorItemNumber { get; }
        byte SensorNumberOfDirections { get; }
        byte SensorUnitOfMeasurement { get; }
        byte SensorDirection1Sign { get; }
        byte SensorDirection2Sign { get; }
        byte SensorNumberOfLoadingPoints { get; }
        float[] SensorLoadingPoints { get; }
        uint[] SensorADCCalibrationValues { get; }  //SENSOR INFO 
        ushort EncoderPPR { get; }  //Encoder
        string Notes { get; set; }
    }
}
