/*
 * Supplies the QIA123 model's analog, digital and streaming implementers and a single-channel
 * calibration model array. The current-input creation method declared for
 * ICreateCurrentInputImplementer throws NotSupportedException.
 */
using ALDEVIA.DeviceCommunication;
using ALDEVIA.LookUpTables;

using System;

namespace ALDEVIA.Devices
{
    internal class DeviceQIA123Factory : DeviceFactory, ICreateDigitalCharacteristicImplementer, ICreateCurrentInputImplementer, ICreateAnalogCharacteristicImplementer
    {
        internal DeviceQIA123Factory(DeviceCommunicationInterface dci) : base(dci) { }

        public IAnalogCharacteristicImplementer CreateAnalogCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1AnalogCharacteristicImplementer(dci, profileCalibrationModels);
        }

        public ISupportStreamingCharacteristicImplementor CreateSupportStreamingCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1SupportStreamingImplementer(dci, profileCalibrationModels);
        }

        public ICurrentInputCharacteristicImplementer CreateCurrentInputCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            throw new NotSupportedException();
        }

        public IDigitalCharacteristicImplementer CreateDigitalCharacteristicImplementer(ProfileCalibrationModel[] profileCalibrationModels)
        {
            return new Gen1DigitalCharacteristicImplementer(dci, profileCalibrationModels);
        }


        /// <summary>
        /// Always builds exactly one model, for channel 0, without asking the device how many
        /// channels it has.
        /// </summary>
        public override ProfileCalibrationModel[] CreateProfileCalibrationModels()
        {
            ProfileCalibrationModel[] profileCalibrationModels = new ProfileCalibrationModel[1];
            int profileNumber = dci.GetDeviceChannelSelectedProfile(0);
            // A selected profile of 255 is replaced: profile 0 is written to channel 0 and the
            // value is then read back. The model therefore holds what the device reports after the
            // write, not an assumed 0.
            if (profileNumber == 255)
            {
                dci.SetDeviceChannelSelectedProfile(0, 0);
                profileNumber = dci.GetDeviceChannelSelectedProfile(0);
            }
            profileCalibrationModels[0] 
                = new DeviceQIA123ProfileCalibrationModel(profileNumber, 0);
            return profileCalibrationModels;
        }
    }
}
