/*
 * Converts a raw unsigned ADC reading into a load by piecewise-linear interpolation between
 * calibration points, for one or, when MultipleDirections is set, two directions, then applies
 * tare, a scale factor and an offset. ConvertADC first finds the segment that holds the reading by
 * comparing it with each direction's offset value, intermediate loading-point values and
 * full-scale value. It passes that segment's two ADC endpoints, their two loads and the direction
 * number to LoadLinearizationValues, which stores them in private fields. The closing formula
 * reads only those fields, so the segment search must finish before it runs, and whichever
 * LoadLinearizationValues call comes last decides the result. The copying constructor takes the
 * loading-point tables and tare settings from another instance of exactly this type.
 */
using System;

namespace ALDEVIA.Devices
{
    /// <summary>
    /// Conversion subtype that overrides ConvertADC with a segment-by-segment straight-line
    /// mapping. Each call reads the calibration members as they are at that moment, so a change to
    /// a table or tare between calls affects the next result with no reset step.
    /// </summary>
    internal class LinearizationConversion : Conversion
    {


        #region Constructors

        // =======================================================
        internal LinearizationConversion() : base(null) { }
        // =======================================================
        // =======================================================
        internal LinearizationConversion(Conversion copyConversion) : base(copyConversion)
        {

            // Exact runtime-type comparison: only a source whose type is exactly
            // LinearizationConversion has its tables copied. Any other Conversion, including a
            // type derived from this one, leaves these members untouched, and only the base copy
            // applies.
            if (copyConversion.GetType() == this.GetType())
            {
                // The type check just above guarantees that this cast succeeds.
                LinearizationConversion copyLinearizationConversion = (LinearizationConversion)copyConversion;

                // Both directions' point tables and their loads are taken over, whether or not the
                // source uses a second direction.
                this.LoadingPointValuesDirection1 = copyLinearizationConversion.LoadingPointValuesDirection1;
                this.LoadingPointValuesDirection2 = copyLinearizationConversion.LoadingPointValuesDirection2;
                this.LoadOfLoadingPointsDirection1 = copyLinearizationConversion.LoadOfLoadingPointsDirection1;
                this.LoadOfLoadingPointsDirection2 = copyLinearizationConversion.LoadOfLoadingPointsDirection2;
                // Tare1 and TareLoad1 feed the closing formula when TareDirection is 1, and Tare2
                // and TareLoad2 feed it when TareDirection is 2.
                this.Tare1 = copyLinearizationConversion.Tare1;
                this.Tare2 = copyLinearizationConversion.Tare2;
                this.TareLoad1 = copyLinearizationConversion.TareLoad1;
                this.TareLoad2 = copyLinearizationConversion.TareLoad2;
                // ConvertADC overwrites TareDirection at its first step, so the copied value only
                // holds until the next conversion.
                this.TareDirection = copyLinearizationConversion.TareDirection;
                this.UseLinearizationMode = copyLinearizationConversion.UseLinearizationMode;

            }
        }
        // ========================================================
        #endregion

        #region Public Functions

        // =======================================================================
        public void LoadLinearizationValues(UInt32 OffsetValue, UInt32 FullScaleValue, double OffsetLoad, double FullScaleLoad, int Direction)
        {
            // Records one linear segment: its lower and upper ADC values, the loads at those two
            // values, and the direction whose tare applies. ConvertADC may call this several times
            // during one search, each call replacing the last, and its closing formula reads these
            // fields. Values set from outside are replaced as soon as ConvertADC runs, because it
            // reloads the default segment first.
            this._LinearizationOffsetValue = OffsetValue;
            this._LinearizationFullScaleValue = FullScaleValue;
            this._LinearizationOffsetLoad = OffsetLoad;
            this._LinearizationFullScaleLoad = FullScaleLoad;
            // Direction also picks the tare in ConvertADC: 1 selects Tare1 and TareLoad1, and 2
            // selects Tare2 and TareLoad2.
            this.TareDirection = Direction;
        }
        // =======================================================================

        #endregion

        #region Internal Functions

        // ==========================================================
        internal override double ConvertADC(UInt32 adcValue)
        {
            // Stays 0 only when TareDirection is neither 1 nor 2 at the end of the search.
            double ConvertValue = 0;
            // ii is the segment index for every loop except one descending direction-1 loop, which
            // uses jj; both start at 1 because index 0 of the point tables is never read.
            int ii = 0;
            int jj = 0;
            // Default segment: the whole direction-1 range from offset to full scale, with
            // direction 1's tare. Any reading that no branch below matches is converted on this
            // single line. That covers a reading on the far side of the offset, a
            // NumberOfLoadingPoints outside 1 to 17, and equal offset and full-scale values. The
            // double bounds are rounded to the nearest integer before the unsigned cast.
            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
            // The search first splits on the signs of the two direction-1 bounds and then on their
            // order. In every sign case, ascending bounds (offset below full scale) use "at least
            // lower, at most upper" tests and extrapolate above full scale, while descending
            // bounds use the mirror tests and extrapolate below full scale.
            if ((this.OffsetValueDirection1 >= 0) & (this.FullScaleValueDirection1 >= 0))
            {
                // Ascending case: readings are expected to rise from the offset value through the
                // loading points to the full-scale value.
                if (this.OffsetValueDirection1 < this.FullScaleValueDirection1)
                {
                    // With one loading point, both the in-range branch and the above-range branch
                    // reload the same whole-range segment as the default. The result is therefore
                    // always the single offset-to-full-scale line, extended past full scale.
                    if (this.NumberOfLoadingPoints == 1)
                    {
                        if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                        else if (adcValue > this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                    }
                    // With two loading points, index 1 holds the only intermediate point, which
                    // splits the range into a lower and an upper segment. A reading exactly equal
                    // to that point takes the lower segment, because the else-if chain stops at
                    // the first match.
                    if (this.NumberOfLoadingPoints == 2)
                    {
                        if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.LoadingPointValuesDirection1[1]))
                        {
                            // Direction-1 points go straight into the unsigned parameter without
                            // rounding, unlike the double offset and full-scale bounds.
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                        }
                        else if ((adcValue >= this.LoadingPointValuesDirection1[1]) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            // The upper segment runs from the intermediate point to full scale, so
                            // its slope can differ from the lower segment's. This difference is
                            // the linearization itself.
                            LoadLinearizationValues(this.LoadingPointValuesDirection1[1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[1], this.FullScaleLoadDirection1, 1);

                        }
                        else if (adcValue > this.FullScaleValueDirection1)
                        {
                            // A reading above full scale is extrapolated on the whole
                            // offset-to-full-scale line, not on the upper segment. Past full
                            // scale, the slope therefore returns to the overall average.
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);

                        }
                    }

                    // For 3 to 17 loading points, indices 1 to N-1 of the point and load tables
                    // hold the intermediate points, which must ascend here. The tables must hold
                    // at least N entries for the indexing below. A count of 18 or more leaves the
                    // default segment in place.
                    if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                    {
                        // The first segment always starts at the offset and ends at point 1, just
                        // as in the two-point case.
                        if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);
                        }
                        else if ((adcValue >= this.LoadingPointValuesDirection1[1]) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            // Each pass tests the segment from point ii to point ii+1, for ii from
                            // 1 to N-2, and the loop never breaks. A reading equal to a shared
                            // point is therefore matched twice, and the later, higher segment
                            // overwrites the earlier one. Example: offset 1000, full scale 9000,
                            // N=3, points 3000 and 6000 with loads 250 and 500; a reading of 4000
                            // skips the first segment and matches ii=1, loading the 3000-to-6000
                            // segment.
                            for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                            {
                                if ((adcValue >= this.LoadingPointValuesDirection1[ii]) && (adcValue <= this.LoadingPointValuesDirection1[ii + 1]))
                                {
                                    LoadLinearizationValues(this.LoadingPointValuesDirection1[ii], this.LoadingPointValuesDirection1[ii + 1], this.LoadOfLoadingPointsDirection1[ii], this.LoadOfLoadingPointsDirection1[ii + 1], 1);
                                }
                            }

                            // The last segment, from point N-1 to full scale, is tested after the
                            // loop, so it wins for a reading exactly at point N-1. In the example
                            // above, a reading of 6000 first matches ii=1 and is then overwritten
                            // here with the 6000-to-9000 segment.
                            if ((adcValue >= this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1]) && (adcValue <= this.FullScaleValueDirection1))
                            {
                                LoadLinearizationValues(this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection1, 1);
                            }

                        }
                        else if (adcValue > this.FullScaleValueDirection1)
                        {
                            // Above full scale, the search falls back to the whole-range line, as
                            // in the one- and two-point cases.
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }

                    }
                }
                else if (this.OffsetValueDirection1 > this.FullScaleValueDirection1)
                {
                    // As in the ascending case, one loading point always yields the single
                    // whole-range line.
                    if (this.NumberOfLoadingPoints == 1)
                    {
                        if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                        else if (adcValue < this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                    }
                    // Example: offset 9000, full scale 1000, point 1 at 5000. A reading of 5000
                    // satisfies the first test and takes the 9000-to-5000 segment, while a reading
                    // of 500 is below full scale and takes the whole-range line.
                    if (this.NumberOfLoadingPoints == 2)
                    {
                        if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                        }
                        else if ((adcValue <= this.LoadingPointValuesDirection1[1]) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues(this.LoadingPointValuesDirection1[1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[1], this.FullScaleLoadDirection1, 1);

                        }
                        else if (adcValue < this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);

                        }
                    }

                    // Same 3-to-17-point search as the ascending case, with every bound reversed.
                    if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                    {
                        if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);
                        }
                        else if ((adcValue <= this.LoadingPointValuesDirection1[1]) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            // The jj loop also does not break, so at a shared point the later
                            // segment, nearer full scale, overwrites the earlier one.
                            for (jj = 1; jj <= (this.NumberOfLoadingPoints - 2); jj++)
                            {
                                if ((adcValue <= this.LoadingPointValuesDirection1[jj]) && (adcValue >= this.LoadingPointValuesDirection1[jj + 1]))
                                {
                                    LoadLinearizationValues(this.LoadingPointValuesDirection1[jj], this.LoadingPointValuesDirection1[jj + 1], this.LoadOfLoadingPointsDirection1[jj], this.LoadOfLoadingPointsDirection1[jj + 1], 1);
                                }
                            }

                            // Tested after the loop, so a reading exactly at point N-1 ends on the
                            // final segment toward full scale.
                            if ((adcValue <= this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1]) && (adcValue >= this.FullScaleValueDirection1))
                            {
                                LoadLinearizationValues(this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection1, 1);
                            }

                        }
                        else if (adcValue < this.FullScaleValueDirection1)
                        {
                            // Below full scale in the descending case, the whole-range line is
                            // used.
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }

                    }

                }
            }
            else if ((this.OffsetValueDirection1 < 0) && (this.FullScaleValueDirection1 < 0))
            {
                // Both bounds are negative here. Because adcValue is unsigned, any test "adcValue
                // at least a negative bound" is always true and any test "adcValue at most a
                // negative bound" is always false. Which segments can be chosen in this branch
                // therefore depends mostly on the unsigned point values.
                if (this.OffsetValueDirection1 > this.FullScaleValueDirection1)
                {
                    // Descending within the negatives, the offset is nearer zero than full scale.
                    // Neither one-point test can hold for an unsigned reading, so the default line
                    // stays.
                    if (this.NumberOfLoadingPoints == 1)
                    {
                        if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                        else if (adcValue < this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                    }
                    // With both bounds negative, the first test can never hold. Only the test
                    // against point 1 can select a segment here, the one from point 1 to full
                    // scale.
                    if (this.NumberOfLoadingPoints == 2)
                    {
                        if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                        }
                        else if ((adcValue <= this.LoadingPointValuesDirection1[1]) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues(this.LoadingPointValuesDirection1[1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[1], this.FullScaleLoadDirection1, 1);

                        }
                        else if (adcValue < this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);

                        }
                    }

                    // The multi-point search keeps the ascending and descending rules used in the
                    // non-negative case, with each test against a negative bound fixed as
                    // described above.
                    if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                    {
                        if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);
                        }
                        else if ((adcValue <= this.LoadingPointValuesDirection1[1]) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                            {
                                if ((adcValue <= this.LoadingPointValuesDirection1[ii]) && (adcValue >= this.LoadingPointValuesDirection1[ii + 1]))
                                {
                                    LoadLinearizationValues(this.LoadingPointValuesDirection1[ii], this.LoadingPointValuesDirection1[ii + 1], this.LoadOfLoadingPointsDirection1[ii], this.LoadOfLoadingPointsDirection1[ii + 1], 1);
                                }
                            }

                            if ((adcValue <= this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1]) && (adcValue >= this.FullScaleValueDirection1))
                            {
                                LoadLinearizationValues(this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection1, 1);
                            }

                        }
                        else if (adcValue < this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }

                    }
                }
                else if (this.OffsetValueDirection1 < this.FullScaleValueDirection1)
                {
                    // Ascending with both bounds negative: the lower-bound tests always pass.
                    // Every reading is above full scale, so with one loading point the above-range
                    // branch always reloads the whole-range line.
                    if (this.NumberOfLoadingPoints == 1)
                    {
                        if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                        else if (adcValue > this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }
                    }
                    // In this sub-case the only segments left to choose come from the
                    // extrapolation branch at the end of each chain.
                    if (this.NumberOfLoadingPoints == 2)
                    {
                        if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                        }
                        else if ((adcValue >= this.LoadingPointValuesDirection1[1]) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues(this.LoadingPointValuesDirection1[1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[1], this.FullScaleLoadDirection1, 1);

                        }
                        else if (adcValue > this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);

                        }
                    }

                    // With 3 to 17 points, the tests against point 1 still depend on the reading,
                    // so the first segment can be chosen only when that test holds.
                    if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                    {
                        if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.LoadingPointValuesDirection1[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);
                        }
                        else if ((adcValue >= this.LoadingPointValuesDirection1[1]) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                            {
                                if ((adcValue >= this.LoadingPointValuesDirection1[ii]) && (adcValue <= this.LoadingPointValuesDirection1[ii + 1]))
                                {
                                    LoadLinearizationValues(this.LoadingPointValuesDirection1[ii], this.LoadingPointValuesDirection1[ii + 1], this.LoadOfLoadingPointsDirection1[ii], this.LoadOfLoadingPointsDirection1[ii + 1], 1);
                                }
                            }

                            if ((adcValue >= this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1]) && (adcValue <= this.FullScaleValueDirection1))
                            {
                                LoadLinearizationValues(this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection1, 1);
                            }

                        }
                        else if (adcValue > this.FullScaleValueDirection1)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                        }

                    }
                }
            }
            else if ((this.OffsetValueDirection1 < 0) && (this.FullScaleValueDirection1 >= 0))
            {
                // A negative offset with a non-negative full scale is always ascending, so only
                // ascending tests appear here. The test "adcValue at least offset" always holds,
                // and the upper bounds alone decide the segment.
                if (this.NumberOfLoadingPoints == 1)
                {
                    if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.FullScaleValueDirection1))
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                    }
                    else if (adcValue > this.FullScaleValueDirection1)
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                    }
                }
                // The two-point selection follows the ascending pattern: lower segment, then upper
                // segment, then whole-range extrapolation above full scale.
                if (this.NumberOfLoadingPoints == 2)
                {
                    if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.LoadingPointValuesDirection1[1]))
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                    }
                    else if ((adcValue >= this.LoadingPointValuesDirection1[1]) && (adcValue <= this.FullScaleValueDirection1))
                    {
                        LoadLinearizationValues(this.LoadingPointValuesDirection1[1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[1], this.FullScaleLoadDirection1, 1);

                    }
                    else if (adcValue > this.FullScaleValueDirection1)
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);

                    }
                }

                // The multi-point selection and its overwrite-on-boundary rule are the same as in
                // the non-negative ascending case.
                if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                {
                    if ((adcValue >= this.OffsetValueDirection1) && (adcValue <= this.LoadingPointValuesDirection1[1]))
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);
                    }
                    else if ((adcValue >= this.LoadingPointValuesDirection1[1]) && (adcValue <= this.FullScaleValueDirection1))
                    {
                        // Later matches overwrite earlier ones here as well, since the loop has no
                        // break.
                        for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                        {
                            if ((adcValue >= this.LoadingPointValuesDirection1[ii]) && (adcValue <= this.LoadingPointValuesDirection1[ii + 1]))
                            {
                                LoadLinearizationValues(this.LoadingPointValuesDirection1[ii], this.LoadingPointValuesDirection1[ii + 1], this.LoadOfLoadingPointsDirection1[ii], this.LoadOfLoadingPointsDirection1[ii + 1], 1);
                            }
                        }

                        if ((adcValue >= this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1]) && (adcValue <= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues(this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection1, 1);
                        }

                    }
                    else if (adcValue > this.FullScaleValueDirection1)
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                    }

                }
            }
            else if ((this.OffsetValueDirection1 >= 0) & (this.FullScaleValueDirection1 < 0))
            {
                // A non-negative offset with a negative full scale is always descending. The test
                // "adcValue at least full scale" always holds, so the below-full-scale fallback
                // branches in this case never match.
                if (this.NumberOfLoadingPoints == 1)
                {
                    if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.FullScaleValueDirection1))
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                    }
                    else if (adcValue < this.FullScaleValueDirection1)
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                    }
                }
                // Two-point descending selection: offset to point 1, then point 1 to full scale.
                if (this.NumberOfLoadingPoints == 2)
                {
                    if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.LoadingPointValuesDirection1[1]))
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                    }
                    else if ((adcValue <= this.LoadingPointValuesDirection1[1]) && (adcValue >= this.FullScaleValueDirection1))
                    {
                        LoadLinearizationValues(this.LoadingPointValuesDirection1[1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[1], this.FullScaleLoadDirection1, 1);

                    }
                    else if (adcValue < this.FullScaleValueDirection1)
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);

                    }
                }

                // Multi-point descending selection, mirroring the jj loop above.
                if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                {
                    if ((adcValue <= this.OffsetValueDirection1) && (adcValue >= this.LoadingPointValuesDirection1[1]))
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), this.LoadingPointValuesDirection1[1], this.OffsetLoadDirection1, this.LoadOfLoadingPointsDirection1[1], 1);

                    }
                    else if ((adcValue <= this.LoadingPointValuesDirection1[1]) && (adcValue >= this.FullScaleValueDirection1))
                    {
                        // This loop also has no break, so the last matching segment is the one
                        // kept.
                        for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                        {
                            if ((adcValue <= this.LoadingPointValuesDirection1[ii]) && (adcValue >= this.LoadingPointValuesDirection1[ii + 1]))
                            {
                                LoadLinearizationValues(this.LoadingPointValuesDirection1[ii], this.LoadingPointValuesDirection1[ii + 1], this.LoadOfLoadingPointsDirection1[ii], this.LoadOfLoadingPointsDirection1[ii + 1], 1);
                            }
                        }

                        if ((adcValue <= this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1]) && (adcValue >= this.FullScaleValueDirection1))
                        {
                            LoadLinearizationValues(this.LoadingPointValuesDirection1[this.NumberOfLoadingPoints - 1], (UInt32)Math.Round(this.FullScaleValueDirection1), this.LoadOfLoadingPointsDirection1[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection1, 1);
                        }

                    }
                    else if (adcValue < this.FullScaleValueDirection1)
                    {
                        LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection1), (UInt32)Math.Round(this.FullScaleValueDirection1), this.OffsetLoadDirection1, this.FullScaleLoadDirection1, 1);
                    }
                }
            }

            // The direction-2 search runs only when MultipleDirections is true. Because it comes
            // after direction 1, any direction-2 match replaces the direction-1 segment and
            // switches TareDirection to 2. If nothing matches here, the direction-1 choice, or the
            // default segment, stays in force.
            if ((this.MultipleDirections) || this.MultipleDirections)
            {
                // Same sign and order split as for direction 1, using the Direction2 offset,
                // full-scale, point and load members, and passing direction 2.
                if ((this.OffsetValueDirection2 >= 0) & (this.FullScaleValueDirection2 >= 0))
                {
                    if (this.OffsetValueDirection2 < this.FullScaleValueDirection2)
                    {
                        // In the ascending case, a reading above direction 2's full scale reloads
                        // direction 2's whole range. Such a reading is then converted with
                        // direction 2's tare, even if a direction-1 segment matched first.
                        if (this.NumberOfLoadingPoints == 1)
                        {
                            if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                            else if (adcValue > this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                        }
                        if (this.NumberOfLoadingPoints == 2)
                        {
                            if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.LoadingPointValuesDirection2[1]))
                            {
                                // Direction-2 point values are passed through Math.Round before
                                // the unsigned cast, unlike direction-1 points, which are passed
                                // unchanged.
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                            }
                            else if ((adcValue >= this.LoadingPointValuesDirection2[1]) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[1], this.FullScaleLoadDirection2, 2);

                            }
                            else if (adcValue > this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);

                            }
                        }

                        // Direction-2 tables follow the same layout: intermediate points at
                        // indices 1 to N-1, with at least N entries needed. NumberOfLoadingPoints
                        // is shared by both directions.
                        if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                        {
                            if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);
                            }
                            else if ((adcValue >= this.LoadingPointValuesDirection2[1]) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                // The loop has no break, so at a shared point the later segment
                                // wins, as in direction 1.
                                for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                                {
                                    if ((adcValue >= this.LoadingPointValuesDirection2[ii]) && (adcValue <= this.LoadingPointValuesDirection2[ii + 1]))
                                    {
                                        LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[ii]), (UInt32)Math.Round(this.LoadingPointValuesDirection2[ii + 1]), this.LoadOfLoadingPointsDirection2[ii], this.LoadOfLoadingPointsDirection2[ii + 1], 2);
                                    }
                                }

                                // Tested last, so a reading exactly at point N-1 ends on the
                                // segment toward direction 2's full scale.
                                if ((adcValue >= this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]) && (adcValue <= this.FullScaleValueDirection2))
                                {
                                    LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection2, 2);
                                }

                            }
                            else if (adcValue > this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }

                        }
                    }
                    else if (this.OffsetValueDirection2 > this.FullScaleValueDirection2)
                    {
                        // Descending direction 2: the comparisons are mirrored, and a reading
                        // below full scale falls back to direction 2's whole range.
                        if (this.NumberOfLoadingPoints == 1)
                        {
                            if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                            else if (adcValue < this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                        }
                        if (this.NumberOfLoadingPoints == 2)
                        {
                            if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                            }
                            else if ((adcValue <= this.LoadingPointValuesDirection2[1]) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[1], this.FullScaleLoadDirection2, 2);

                            }
                            else if (adcValue < this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);

                            }
                        }

                        // Multi-point descending search for direction 2; the points must fall from
                        // index 1 toward full scale.
                        if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                        {
                            if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);
                            }
                            else if ((adcValue <= this.LoadingPointValuesDirection2[1]) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                // This loop also never breaks, so the final match is kept.
                                for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                                {
                                    if ((adcValue <= this.LoadingPointValuesDirection2[ii]) && (adcValue >= this.LoadingPointValuesDirection2[ii + 1]))
                                    {
                                        LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[ii]), (UInt32)Math.Round(this.LoadingPointValuesDirection2[ii + 1]), this.LoadOfLoadingPointsDirection2[ii], this.LoadOfLoadingPointsDirection2[ii + 1], 2);
                                    }
                                }

                                if ((adcValue <= this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]) && (adcValue >= this.FullScaleValueDirection2))
                                {
                                    LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection2, 2);
                                }

                            }
                            else if (adcValue < this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }

                        }

                    }
                }
                else if ((this.OffsetValueDirection2 < 0) && (this.FullScaleValueDirection2 < 0))
                {
                    // Both direction-2 bounds are negative, so the same always-true and
                    // always-false unsigned comparisons described for direction 1 apply here.
                    if (this.OffsetValueDirection2 > this.FullScaleValueDirection2)
                    {
                        if (this.NumberOfLoadingPoints == 1)
                        {
                            if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                            else if (adcValue < this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                        }
                        if (this.NumberOfLoadingPoints == 2)
                        {
                            if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                            }
                            else if ((adcValue <= this.LoadingPointValuesDirection2[1]) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[1], this.FullScaleLoadDirection2, 2);

                            }
                            else if (adcValue < this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);

                            }
                        }

                        // Multi-point search with negative direction-2 bounds; only the tests
                        // against the unsigned point values can vary.
                        if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                        {
                            if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);
                            }
                            else if ((adcValue <= this.LoadingPointValuesDirection2[1]) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                                {
                                    if ((adcValue <= this.LoadingPointValuesDirection2[ii]) && (adcValue >= this.LoadingPointValuesDirection2[ii + 1]))
                                    {
                                        LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[ii]), (UInt32)Math.Round(this.LoadingPointValuesDirection2[ii + 1]), this.LoadOfLoadingPointsDirection2[ii], this.LoadOfLoadingPointsDirection2[ii + 1], 2);
                                    }
                                }

                                if ((adcValue <= this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]) && (adcValue >= this.FullScaleValueDirection2))
                                {
                                    LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection2, 2);
                                }

                            }
                            else if (adcValue < this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }

                        }
                    }
                    else if (this.OffsetValueDirection2 < this.FullScaleValueDirection2)
                    {
                        // Ascending with negative direction-2 bounds: every reading is above full
                        // scale, so the extrapolation branches can replace the direction-1 segment
                        // with direction 2's whole range.
                        if (this.NumberOfLoadingPoints == 1)
                        {
                            if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                            else if (adcValue > this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }
                        }
                        if (this.NumberOfLoadingPoints == 2)
                        {
                            if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                            }
                            else if ((adcValue >= this.LoadingPointValuesDirection2[1]) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[1], this.FullScaleLoadDirection2, 2);

                            }
                            else if (adcValue > this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);

                            }
                        }

                        // The multi-point form of the case above; the first segment can be chosen
                        // only if the test against point 1 holds.
                        if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                        {
                            if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.LoadingPointValuesDirection2[1]))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);
                            }
                            else if ((adcValue >= this.LoadingPointValuesDirection2[1]) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                                {
                                    if ((adcValue >= this.LoadingPointValuesDirection2[ii]) && (adcValue <= this.LoadingPointValuesDirection2[ii + 1]))
                                    {
                                        LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[ii]), (UInt32)Math.Round(this.LoadingPointValuesDirection2[ii + 1]), this.LoadOfLoadingPointsDirection2[ii], this.LoadOfLoadingPointsDirection2[ii + 1], 2);
                                    }
                                }

                                if ((adcValue >= this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]) && (adcValue <= this.FullScaleValueDirection2))
                                {
                                    LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection2, 2);
                                }

                            }
                            else if (adcValue > this.FullScaleValueDirection2)
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                            }

                        }
                    }
                }
                else if ((this.OffsetValueDirection2 < 0) && (this.FullScaleValueDirection2 >= 0))
                {
                    // A negative direction-2 offset with a non-negative full scale is always
                    // ascending; the lower-bound test always passes.
                    if (this.NumberOfLoadingPoints == 1)
                    {
                        if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.FullScaleValueDirection2))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                        }
                        else if (adcValue > this.FullScaleValueDirection2)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                        }
                    }
                    if (this.NumberOfLoadingPoints == 2)
                    {
                        if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.LoadingPointValuesDirection2[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                        }
                        else if ((adcValue >= this.LoadingPointValuesDirection2[1]) && (adcValue <= this.FullScaleValueDirection2))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[1], this.FullScaleLoadDirection2, 2);

                        }
                        else if (adcValue > this.FullScaleValueDirection2)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);

                        }
                    }

                    // The multi-point ascending search for direction 2, with the same
                    // overwrite-on-boundary rule.
                    if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                    {
                        if ((adcValue >= this.OffsetValueDirection2) && (adcValue <= this.LoadingPointValuesDirection2[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);
                        }
                        else if ((adcValue >= this.LoadingPointValuesDirection2[1]) && (adcValue <= this.FullScaleValueDirection2))
                        {
                            for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                            {
                                if ((adcValue >= this.LoadingPointValuesDirection2[ii]) && (adcValue <= this.LoadingPointValuesDirection2[ii + 1]))
                                {
                                    LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[ii]), (UInt32)Math.Round(this.LoadingPointValuesDirection2[ii + 1]), this.LoadOfLoadingPointsDirection2[ii], this.LoadOfLoadingPointsDirection2[ii + 1], 2);
                                }
                            }

                            if ((adcValue >= this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]) && (adcValue <= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection2, 2);
                            }

                        }
                        else if (adcValue > this.FullScaleValueDirection2)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                        }

                    }
                }
                else if ((this.OffsetValueDirection2 >= 0) & (this.FullScaleValueDirection2 < 0))
                {
                    // A non-negative direction-2 offset with a negative full scale is always
                    // descending, and its below-full-scale fallbacks cannot match.
                    if (this.NumberOfLoadingPoints == 1)
                    {
                        if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.FullScaleValueDirection2))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                        }
                        else if (adcValue < this.FullScaleValueDirection2)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                        }
                    }
                    if (this.NumberOfLoadingPoints == 2)
                    {
                        if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.LoadingPointValuesDirection2[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                        }
                        else if ((adcValue <= this.LoadingPointValuesDirection2[1]) && (adcValue >= this.FullScaleValueDirection2))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[1], this.FullScaleLoadDirection2, 2);

                        }
                        else if (adcValue < this.FullScaleValueDirection2)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);

                        }
                    }


                    // The multi-point descending search for direction 2 in this mixed-sign case.
                    if ((this.NumberOfLoadingPoints > 2) & (this.NumberOfLoadingPoints < 18))
                    {
                        if ((adcValue <= this.OffsetValueDirection2) && (adcValue >= this.LoadingPointValuesDirection2[1]))
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.LoadingPointValuesDirection2[1]), this.OffsetLoadDirection2, this.LoadOfLoadingPointsDirection2[1], 2);

                        }
                        else if ((adcValue <= this.LoadingPointValuesDirection2[1]) && (adcValue >= this.FullScaleValueDirection2))
                        {
                            // A reading that falls inside no direction-2 segment leaves the
                            // earlier selection unchanged.
                            for (ii = 1; ii <= (this.NumberOfLoadingPoints - 2); ii++)
                            {
                                if ((adcValue <= this.LoadingPointValuesDirection2[ii]) && (adcValue >= this.LoadingPointValuesDirection2[ii + 1]))
                                {
                                    LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[ii]), (UInt32)Math.Round(this.LoadingPointValuesDirection2[ii + 1]), this.LoadOfLoadingPointsDirection2[ii], this.LoadOfLoadingPointsDirection2[ii + 1], 2);
                                }
                            }

                            if ((adcValue <= this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]) && (adcValue >= this.FullScaleValueDirection2))
                            {
                                LoadLinearizationValues((UInt32)Math.Round(this.LoadingPointValuesDirection2[this.NumberOfLoadingPoints - 1]), (UInt32)Math.Round(this.FullScaleValueDirection2), this.LoadOfLoadingPointsDirection2[this.NumberOfLoadingPoints - 1], this.FullScaleLoadDirection2, 2);
                            }

                        }
                        else if (adcValue < this.FullScaleValueDirection2)
                        {
                            LoadLinearizationValues((UInt32)Math.Round(this.OffsetValueDirection2), (UInt32)Math.Round(this.FullScaleValueDirection2), this.OffsetLoadDirection2, this.FullScaleLoadDirection2, 2);
                        }
                    }
                }
            }
            // The selected segment gives the line load = (reading - lower ADC - tare) x slope +
            // lower load - tare load, and the result is then multiplied by ScaleFactor and has
            // Offset added. Example: segment 3000 to 6000 with loads 250 to 500, reading 4000,
            // tares 0, ScaleFactor 1, Offset 0. The slope is 250/3000, and 1000 x 250/3000 + 250
            // gives about 333.33.
            if (this.TareDirection == 1)
            {

                // Tare1 shifts the reading before the slope is applied, and TareLoad1 shifts the
                // load after it. A segment whose two ADC endpoints are equal gives a zero divisor.
                ConvertValue = (((adcValue - this._LinearizationOffsetValue - Tare1) * ((this._LinearizationFullScaleLoad - this._LinearizationOffsetLoad) / (this._LinearizationFullScaleValue - this._LinearizationOffsetValue))) + this._LinearizationOffsetLoad - TareLoad1) * this.ScaleFactor + this.Offset;
            }
            else if (this.TareDirection == 2)
            {
                // The same formula as for direction 1, but with Tare2 and TareLoad2, chosen when
                // the last segment loaded came from direction 2.
                ConvertValue = (((adcValue - this._LinearizationOffsetValue - Tare2) * ((this._LinearizationFullScaleLoad - this._LinearizationOffsetLoad) / (this._LinearizationFullScaleValue - this._LinearizationOffsetValue))) + this._LinearizationOffsetLoad - TareLoad2) * this.ScaleFactor + this.Offset;
            }
            // The value returned depends on the last LoadLinearizationValues call, so reordering
            // the searches above would change which segment and tare apply.
            return ConvertValue;

        }

        // =======================================================
        #endregion
    }
}
