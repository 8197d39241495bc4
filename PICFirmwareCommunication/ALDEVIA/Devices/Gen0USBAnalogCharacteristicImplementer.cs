using ALDEVIA.DeviceCommunication;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Offset and span of a Gen0 USB profile are the raw ADC values of its zero and full-scale
    /// points. They are written into the loading point slots the board reads them back from: the
    /// first direction's zero in slot 0 and full scale in slot 15, the second direction's in slot 7
    /// and slot 14.
    /// </summary>
    internal class Gen0USBAnalogCharacteristicImplementer : CharacteristicImplementer, IAnalogCharacteristicImplementer
    {
        internal Gen0USBAnalogCharacteristicImplementer(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        public uint GetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction)
        {
            var gen0Dci = DCI as IGen0DeviceCommunicationInterface;
            return gen0Dci.GetOffsetValueDirectionX(profileNumber, (int)direction);
        }

        public uint GetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction)
        {
            var gen0Dci = DCI as IGen0DeviceCommunicationInterface;
            return gen0Dci.GetFullScaleValueDirectionX(profileNumber, (int)direction);
        }

        public void SetProfileXDirectionXOffset(int profileNumber, CalibrationDirections direction, uint offsetValue)
        {
            var gen0Dci = DCI as IGen0DeviceCommunicationInterface;
            gen0Dci.SetProfileXLoadingPointValue(profileNumber, direction == CalibrationDirections.Positive ? 0 : 7, offsetValue);
        }

        public void SetProfileXDirectionXSpan(int profileNumber, CalibrationDirections direction, uint spanValue)
        {
            var gen0Dci = DCI as IGen0DeviceCommunicationInterface;
            gen0Dci.SetProfileXLoadingPointValue(profileNumber, direction == CalibrationDirections.Positive ? 15 : 14, spanValue);
        }
    }
}
