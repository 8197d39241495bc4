/*
 * Holds the calibration data that maps raw ADC readings to load for up to two directions, and
 * leaves the mapping itself to subclasses through ConvertADC. For each direction, loading points
 * are kept as parallel arrays: the raw values and the loads they correspond to. The offset-value
 * properties are views onto element 0 of the raw-value arrays rather than separate storage. The
 * copy constructor clones those arrays and copies the scalar calibration values, so a copy can
 * change its arrays without touching the source.
 */
using System;
using System.Linq;
using System.Security.Authentication;
using ALDEVIA.DeviceCommunication;


namespace ALDEVIA.Devices
{
	/// <summary>
	/// Tranforms raw values into load values
	/// </summary>
	public abstract class Conversion
	{

		#region Fields

		/// <summary>
		/// Linearization offset and full-scale pairs kept for subclasses. The copy constructor does
		/// not copy them, so a copied conversion starts with all four at zero.
		/// </summary>
		protected double _LinearizationOffsetValue;

		protected double _LinearizationFullScaleValue;

		protected double _LinearizationOffsetLoad;

		protected double _LinearizationFullScaleLoad;

        #endregion

        #region Constructors/copy

        /// <summary>
        /// A null argument leaves every property at its default, with all four arrays null. Each
        /// array is cloned through ?., so a null source array stays null in the copy.
        /// UseLinearizationMode, Tare1, Tare2, TareLoad1, TareLoad2 and TareDirection are not
        /// copied.
        /// </summary>
        internal Conversion(Conversion copyThis)
        {
            // copy all the attributes of the given conversion if the parameter is not null
            if (copyThis != null)
            {
                this.LoadingPointValuesDirection1 = (UInt32[])copyThis.LoadingPointValuesDirection1?.Clone();
                this.LoadingPointValuesDirection2 = (double[])copyThis.LoadingPointValuesDirection2?.Clone();
                this.LoadOfLoadingPointsDirection1 = (float[])copyThis.LoadOfLoadingPointsDirection1?.Clone();
                this.LoadOfLoadingPointsDirection2 = (float[])copyThis.LoadOfLoadingPointsDirection2?.Clone();
                // Writes only into the first element of the loading point array copied above.
                this.OffsetValueDirection1 = copyThis.OffsetValueDirection1;
                this.OffsetValueDirection2 = copyThis.OffsetValueDirection2;
                this.FullScaleValueDirection1 = copyThis.FullScaleValueDirection1;
                this.FullScaleValueDirection2 = copyThis.FullScaleValueDirection2;
                this.OffsetLoadDirection1 = copyThis.OffsetLoadDirection1;
                this.OffsetLoadDirection2 = copyThis.OffsetLoadDirection2;
                this.FullScaleLoadDirection1 = copyThis.FullScaleLoadDirection1;
                this.FullScaleLoadDirection2 = copyThis.FullScaleLoadDirection2;
                this.Tare = copyThis.Tare;
                this.ScaleFactor = copyThis.ScaleFactor;
                this.MidPointoffset = copyThis.MidPointoffset;
                this.MultipleDirections = copyThis.MultipleDirections;
                this.Offset = copyThis.Offset;
            }
}
        #endregion
		
		internal Boolean UseLinearizationMode
		{
			get;
            set;
        }

        /// <summary>
        /// Reads and writes element 0 of LoadingPointValuesDirection1, so that array must be
        /// assigned first, because LINQ's FirstOrDefault and Count throw ArgumentNullException on a
        /// null array. An empty array reads as 0 and ignores writes.
        /// </summary>
        internal double OffsetValueDirection1
        {
            get
            { return LoadingPointValuesDirection1.FirstOrDefault(); }
            set
            {
                if (LoadingPointValuesDirection1.Count() > 0)
                {
                    // The cast to uint drops the fraction, e.g. 1234.9 is stored as 1234 and reads
                    // back as 1234.0.
                    LoadingPointValuesDirection1[0] = (uint)value;
                }
            }
        }

        /// <summary>
        /// Same view onto element 0 as direction 1, but this array holds doubles, so the value is
        /// stored without rounding.
        /// </summary>
        internal double OffsetValueDirection2
        {
            get
            { return LoadingPointValuesDirection2.FirstOrDefault(); }
            set
            {
                if (LoadingPointValuesDirection2.Count() > 0)
                {
                    LoadingPointValuesDirection2[0] = value;
                }
            }
        }
        internal double FullScaleValueDirection1
        { get; set; }

        internal double FullScaleValueDirection2
        { get; set; }

        internal float OffsetLoadDirection1
        { get; set; }

        internal float OffsetLoadDirection2
        { get; set; }

        internal float FullScaleLoadDirection1
        { get; set; }

        internal float FullScaleLoadDirection2
        { get; set; }

		internal double Tare
		{
			get;
            set;
        }

		internal double Offset
		{
			get;
            set;
        }

		internal double ScaleFactor
		{
			get;
            set;
        }

		internal double MidPointoffset
		{
			get;
			set;
		}

		internal bool MultipleDirections
		{
			get;
            set;
        }

		/// <summary>
		/// Counts only the direction 1 raw values. The direction 2 arrays are not checked against
		/// this length, and a null direction 1 array throws NullReferenceException here.
		/// </summary>
		internal int NumberOfLoadingPoints
		{
			get
            { return LoadingPointValuesDirection1.Length; }
        }

		internal UInt32[] LoadingPointValuesDirection1
		{ get; set; }

		internal double[] LoadingPointValuesDirection2
		{ get; set; }

        internal float[] LoadOfLoadingPointsDirection1
        { get; set; }

        internal float[] LoadOfLoadingPointsDirection2
        { get; set; }

        /// <summary>
        /// Per-direction tare values, kept separately from Tare.
        /// </summary>
        internal Double Tare1 { get; set; }
        internal Double Tare2 { get; set; }
        internal Double TareLoad1 { get; set; }
        internal Double TareLoad2 { get; set; }

        internal int TareDirection { get; set; }

        /// <summary>
        /// Each subclass implements this to turn one raw ADC count into a load value using the
        /// calibration data above.
        /// </summary>
        internal abstract Double ConvertADC(UInt32 adcValue);
    }
}
