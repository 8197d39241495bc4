using ALDEVIA.DeviceCommunication;
using System;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Digital calibration of the handheld boards. It works through the same Gen0 calls as the USB
    /// boards; only the loading point slots differ, and the boards keep no direction type.
    /// </summary>
    internal class Gen0IHHDigitalCharacteristic : Gen0USBDigtialCharacteristicImplementer
    {
        internal Gen0IHHDigitalCharacteristic(DeviceCommunicationInterface dci, ProfileCalibrationModel[] profileCalibrationModels) : base(dci, profileCalibrationModels) { }

        /// <summary>
        /// A handheld board keeps two points per direction in loading points 0 to 3: 0 and 1 for
        /// the first direction, 2 and 3 for the second.
        /// </summary>
        protected override int GetBoardLoadingPoint(LoadingPoint loadingPoint, int profileNumber)
        {
            return (int)loadingPoint.Direction * 2 + loadingPoint.PointIndex;
        }

        /// <summary>
        /// The handheld boards store only whether a profile has one or two directions.
        /// </summary>
        public override string GetProfileXDirectionType(int profileNumber, CalibrationDirections direction)
        {
            throw new NotSupportedException("The handheld boards keep no direction type.");
        }
    }
}
