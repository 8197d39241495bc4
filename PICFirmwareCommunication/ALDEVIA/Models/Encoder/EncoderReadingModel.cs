/*
 * Models an encoder sample whose values are set only through the internal constructors, because
 * the setters are private. SensorAndEncoderReadingModel adds a sensor Reading. It can be built
 * from four separate values or from an existing EncoderReadingModel whose four values it copies.
 */
using ALDEVIA.CommonEnums;
using ALDEVIA.Devices;
using System.Text;

namespace ALDEVIA.Models.Encoder {
    /// <summary>
    /// Holds one encoder sample: the angle in degrees and the rpm, each for both the clockwise and
    /// counter-clockwise directions.
    /// </summary>
    public class EncoderReadingModel {
        /// <summary>
        /// The constructor parameters share their property names, so this. picks the property and
        /// the bare name picks the argument.
        /// </summary>
        internal EncoderReadingModel(double ClockwiseAngle, double CounterClockwiseAngle, double ClockwiseRPM, double CounterClockwiseRPM) {
            this.ClockwiseAngle = ClockwiseAngle;
            this.CounterClockwiseAngle = CounterClockwiseAngle;

            this.ClockwiseRPM = ClockwiseRPM;
            this.CounterClockwiseRPM = CounterClockwiseRPM;
        }

        public double ClockwiseAngle { get; private set; }

        public double CounterClockwiseAngle { get; private set; }

        public double ClockwiseRPM { get; private set; }

        public double CounterClockwiseRPM { get; private set; }
    }

    /// <summary>
    /// Adds the sensor reading to an encoder sample.
    /// </summary>
    public class SensorAndEncoderReadingModel : EncoderReadingModel {
        internal SensorAndEncoderReadingModel(double ClockwiseAngle, double CounterClockwiseAngle, double ClockwiseRPM, double CounterClockwiseRPM, double ADCReading) : base(ClockwiseAngle, CounterClockwiseAngle, ClockwiseRPM, CounterClockwiseRPM) {
            this.Reading = ADCReading;
        }

        /// <summary>
        /// Reads the four values from encoderModel, so a null encoderModel throws a
        /// NullReferenceException.
        /// </summary>
        internal SensorAndEncoderReadingModel(double ADCReading, EncoderReadingModel encoderModel) : base(encoderModel.ClockwiseAngle, encoderModel.CounterClockwiseAngle, encoderModel.ClockwiseRPM, encoderModel.CounterClockwiseRPM) {
            this.Reading = ADCReading;
        }

        public double Reading { get; private set; }
    }
}
