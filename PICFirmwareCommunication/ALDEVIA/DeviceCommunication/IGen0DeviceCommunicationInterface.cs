/*
 * Declares the older-generation device commands, keyed by sensor output number or profile number,
 * with an int direction wherever a value differs by direction. Calibration data can be read as
 * whole per-direction lists, with raw uint points beside their float loads, or one LoadingPoint at
 * a time. Fullscale and offset values are fetched separately. Writes cover averaging, sampling
 * rate, gain, unit of measure, loading points and a board reset, and streaming runs through
 * separate pre, fetch and post calls per profile.
 */
using System.Collections;
using System.Collections.Generic;
using ALDEVIA.Devices;

namespace ALDEVIA.DeviceCommunication {
    internal interface IGen0DeviceCommunicationInterface {
        int GetAverageSetting(int profileNumber);
        uint GetOffsetValueDirectionX(int sensorOutputNumber, int direction);
        IList<uint> GetLoadingPointsDirectionX(int sensorOutputNumber, int direction);
        uint GetFullScaleValueDirectionX(int sensorOutputNumber, int direction);
        float GetOffsetLoadDirectionX(int sensorOutputNumber, int direction);
        IList<float> GetLoadOfLoadingPointsDirectionX(int sensorOutputNumber, int direction);
        // There seems to be versions of this function in IHH
        int GetProfileXEEPromBackupPage(int profile);
        void SetProfileXEEPromBackupPage(int profile, int backupPage);
        float GetFullscaleLoadDirectionX(int sensorOutputNumber, int direction);
        int GetProfileXNumberOfLoadingPoints(int sensorOutputNumber);
        UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber);
        /// <summary>
        /// Unit of measure is the UnitsOfMeasure enum here, where
        /// IFirmwareVersion2CommunicationInterface uses an int.
        /// </summary>
        void SetProfileXUnitOfMeasure(int profileNumber, UnitsOfMeasure unitOfMeasure);
        LoadingPoint GetProfileXDirectionXLoadingPointX(int profileNumber, int direction, int pointIndex);
        void ResetBoard();
        void SetAverageSetting(int sensorOutputNumber, int averageSetting);
        void SetSensorConfiguration(int sensorOutputNumber, int sensorConfiguration);
        void SetLoadSwitch(int sensorOutputNumber, int simulatedLoad);
        void SetLoadOfLoadingPoint(int sensorOutputNumber, int loadingPoint, float loadValue);
        void SetProfileXLoadingPointValue(int profileNumber, int loadingPoint, uint value);
        void SetProfileXNumberOfLoadingPoints(int profileNumber, int numberOfLoadingPoints);
        void SetProfileXSamplingRate(int profileNumber, int samplingRate);
        void PreStreamingLogic(int profile);
        /// <summary>
        /// Returns object, so callers cast the streamed data to the implementation's type.
        /// </summary>
        object GetStreamingDataForProfileX(int profile);
        void PostStreamingLogic(int profile);
        // These were implemented by the ihh interface underbeneath the gen0 device communication layer
        void SetProfileXGain(int profile, int value);
        int GetProfileXGain(int profile);

       
    }
}
