/*
 * Public contract for a digitally calibrated input. Each channel has loading points per direction
 * and their count, plus unit, scale factor, offset and sampling rate, with matching profile
 * getters, live readings and a linearization flag. Every setter method takes a channel number, and
 * profiles are only read here.
 */
using System;
using System.Collections.Generic;

namespace ALDEVIA.Devices
{
    public interface ISupportDigitalCharacteristics
    {
        event EventHandler SamplingRateChanged;

        bool UseLinearization { get; set; }

        /// <summary>
        /// A loading point is addressed by calibration-point index and direction, so one channel
        /// can hold separate points for each direction.
        /// </summary>
        LoadingPoint GetProfileXLoadingPoint(int profileNumber, int calibrationPoint, CalibrationDirections direction);
        LoadingPoint GetChannelXLoadingPoint(int channelNumber, int calibrationPoint, CalibrationDirections direction);

        int GetProfileXNumberOfLoadingPoints(int profileNumber);
        int GetChannelXNumberOfLoadingPoints(int channelNumber);

        void SetChannelXNumberLoadingPoints(int channelNumber, int value);

        IEnumerable<LoadingPoint> GetChannelXAllLoadingPointsForDirection(int channelNumber, CalibrationDirections direction);
        void SetChannelXLoadingPoint(int channelNumber, LoadingPoint loadingPoint);

        void SetChannelXUnitOfMeasure(int channelNumber, UnitsOfMeasure value);
        UnitsOfMeasure GetProfileXUnitOfMeasure(int profileNumber);
        UnitsOfMeasure GetChannelXUnitOfMeasure(int channelNumber);

        double GetChannelXReading(int channelNumber);

        List<String> GetChannelXSamplingRatePossibleValues(int channelNumber);
        /// <summary>
        /// Sampling rates travel as strings, and the possible-values list gives the strings offered
        /// for that channel.
        /// </summary>
        void SetChannelXSamplingRate(int channelNumber, string samplesPerSecond);
        string GetProfileXSamplingRate(int profileNumber);
        string GetChannelXSamplingRate(int channelNumber);

        string GetChannelXDirectionXType(int channelNumber, CalibrationDirections direction);

        void SetChannelXScaleFactor(int channelNumber, double scaleFactor);
        void SetChannelXOffset(int channelNumber, double offset);
    }
}
