/*
 * Public analog offset and span access, each offered both by profile number and by channel number,
 * always with a calibration direction and uint values. The profile forms match
 * IAnalogCharacteristicImplementer's signatures, which have no channel forms.
 */
namespace ALDEVIA.Devices {
    public interface ISupportAnalogCharacteristics {
        uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction);
        uint GetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction);
        uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction);
        uint GetChannelXDirectionXSpan(int channelNumber, CalibrationDirections direction);
        void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offset);
        void SetChannelXDirectionXOffset(int channelNumber, CalibrationDirections direction, uint offset);
        void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint span);
        void SetChannelXDirectionXSpan(int channelNumber, CalibrationDirections directions, uint span);
    }
}
