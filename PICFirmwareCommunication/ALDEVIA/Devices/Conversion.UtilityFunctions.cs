/*
 * Converts raw ADC counts into calibrated readings and decodes a packed integer direction code.
 * NonLinearizationConversion applies a straight-line calibration for each direction. It shifts
 * ADCValue by that direction's zero count and by Tare, scales by full-scale load over the count
 * span and by ScaleFactor, then adds Offset. GetADCFromCalculatedReading inverts that line for
 * direction 1. UtilityFunctions reads the direction code: bit 0x10 marks a paired two-direction
 * setup, the low bits choose the pair or the single direction, and bits 0xE0 hold the channel
 * number.
 */
using System;

namespace ALDEVIA.Devices
{
	/// <summary>
	/// Linear calibration whose settings come from the Conversion base; the parameterless
	/// constructor passes null to that base, and the other passes an existing conversion on.
	/// </summary>
	internal class NonLinearizationConversion : Conversion
	{
		internal NonLinearizationConversion()
			: base(null)
		{
		}

		internal NonLinearizationConversion(Conversion conversion)
			: base(conversion)
		{
		}

		/// <summary>
		/// Picks the direction 1 or direction 2 calibration from where ADCValue falls, then applies
		/// the same linear formula. Subtracting a double offset promotes the uint to double, so a
		/// count below the offset gives a negative reading rather than wrapping around.
		/// </summary>
		internal override double ConvertADC(uint ADCValue)
		{
			double num = 0.0;
			// With a single direction, the direction-1 line is used for every count, even outside
			// its calibrated span.
			if (MultipleDirections)
			{
				// Each sign case below repeats one of two bodies. The rising body applies when
				// direction 1's full-scale count is above its offset, and the falling body when it
				// is below.
				if (OffsetValueDirection1 >= 0.0 & FullScaleValueDirection1 >= 0.0)
				{
					// Rising case: counts from the direction-1 offset upward, including counts
					// past full scale, use direction 1. Counts strictly between the two offsets
					// split at MidPointoffset, going to direction 1 at or above it. Anything else
					// uses direction 2. If the two direction-1 counts are equal, neither inner
					// branch matches and the result stays 0.0.
					if (OffsetValueDirection1 < FullScaleValueDirection1)
					{
						if (ADCValue >= OffsetValueDirection1 & ADCValue <= FullScaleValueDirection1)
						{
							// Example: offset 1000, full scale 5000, full-scale load 100, Tare 0,
							// ScaleFactor 1 and Offset 0, with ADC 3000, give (3000 - 1000) * 100
							// / 4000 = 50.
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue > FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue < OffsetValueDirection1 & ADCValue > OffsetValueDirection2)
						{
							// Example: with offsets 1000 and 900 and MidPointoffset 950, ADC 960
							// uses direction 1 and ADC 920 uses direction 2.
							if (ADCValue >= MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
							}
							else if (ADCValue < MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
							}
						}
						else
						{
							num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
						}
					}
					else if (OffsetValueDirection1 > FullScaleValueDirection1)
					{
						// Falling case mirrors the rising one. Counts from the offset downward use
						// direction 1. Counts strictly above it and below the direction-2 offset
						// split at MidPointoffset, and values at or below it stay on direction 1.
						if (ADCValue <= OffsetValueDirection1 & ADCValue >= FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue < FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue > OffsetValueDirection1 & ADCValue < OffsetValueDirection2)
						{
							if (ADCValue <= MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
							}
							else if (ADCValue > MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
							}
						}
						else
						{
							num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
						}
					}
				}
				else if (OffsetValueDirection1 < 0.0 & FullScaleValueDirection1 < 0.0)
				{
					// Same two bodies as above, chosen by the same comparison of the direction-1
					// offset with its full-scale count.
					if (OffsetValueDirection1 > FullScaleValueDirection1)
					{
						if (ADCValue <= OffsetValueDirection1 & ADCValue >= FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue < FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue > OffsetValueDirection1 & ADCValue < OffsetValueDirection2)
						{
							if (ADCValue <= MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
							}
							else if (ADCValue > MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
							}
						}
						else
						{
							num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
						}
					}
					else if (OffsetValueDirection1 < FullScaleValueDirection1)
					{
						if (ADCValue >= OffsetValueDirection1 & ADCValue <= FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue > FullScaleValueDirection1)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue < OffsetValueDirection1 & ADCValue > OffsetValueDirection2)
						{
							if (ADCValue >= MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
							}
							else if (ADCValue < MidPointoffset)
							{
								num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
							}
						}
						else
						{
							num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
						}
					}
				}
				else if (OffsetValueDirection1 < 0.0 & FullScaleValueDirection1 >= 0.0)
				{
					// A negative offset with a non-negative full scale always means a rising
					// direction 1, so only the rising body is needed here.
					if (ADCValue >= OffsetValueDirection1 & ADCValue <= FullScaleValueDirection1)
					{
						num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
					}
					else if (ADCValue > FullScaleValueDirection1)
					{
						num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
					}
					else if (ADCValue < OffsetValueDirection1 & ADCValue > OffsetValueDirection2)
					{
						if (ADCValue >= MidPointoffset)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue < MidPointoffset)
						{
							num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
						}
					}
					else
					{
						num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
					}
				}
				else if (OffsetValueDirection1 >= 0.0 & FullScaleValueDirection1 < 0.0)
				{
					// A non-negative offset with a negative full scale always means a falling
					// direction 1, so only the falling body appears.
					if (ADCValue <= OffsetValueDirection1 & ADCValue >= FullScaleValueDirection1)
					{
						num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
					}
					else if (ADCValue < FullScaleValueDirection1)
					{
						num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
					}
					else if (ADCValue > OffsetValueDirection1 & ADCValue < OffsetValueDirection2)
					{
						if (ADCValue <= MidPointoffset)
						{
							num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
						}
						else if (ADCValue > MidPointoffset)
						{
							num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
						}
					}
					else
					{
						num = (ADCValue - OffsetValueDirection2 - Tare) * (FullScaleLoadDirection2 * 1f) / (FullScaleValueDirection2 - OffsetValueDirection2) * ScaleFactor + Offset;
					}
				}
			}
			else if (!MultipleDirections)
			{
				num = (ADCValue - OffsetValueDirection1 - Tare) * (FullScaleLoadDirection1 * 1f) / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor + Offset;
			}
			return num;
		}

		/// <summary>
		/// Inverts the direction-1 line and ignores Tare: subtract Offset, divide by the
		/// load-per-count slope times ScaleFactor, add back the direction-1 offset, then round.
		/// With the numbers above, a reading of 50 gives 50 / (100 / 4000) + 1000 = 3000.
		/// </summary>
		public uint GetADCFromCalculatedReading(double calculatedReading)
		{
			return (uint)Math.Round((calculatedReading - Offset) / (FullScaleLoadDirection1 * 1f / (FullScaleValueDirection1 - OffsetValueDirection1) * ScaleFactor) + OffsetValueDirection1);
		}
	}
	/// <summary>
	/// Helpers that decode bit fields of an integer direction code.
	/// </summary>
	internal static class UtilityFunctions
	{
		internal static bool LoadMultipleDirections(int Direction)
		{
			bool result = false;
			// (Direction & 0x10) / 16.0 is exactly 0 or 1, so these two tests cover every input.
			if ((Direction & 0x10) / 16.0 == 0.0)
			{
				result = false;
			}
			else if ((Direction & 0x10) / 16.0 == 1.0)
			{
				// Only low five-bit values 16 to 21 count as multiple directions, that is bit 0x10
				// plus a low nibble of 0 to 5. Bit 0x10 with a higher nibble returns false.
				switch (Direction & 0x1F)
				{
				case 16:
					result = true;
					break;
				case 17:
					result = true;
					break;
				case 18:
					result = true;
					break;
				case 19:
					result = true;
					break;
				case 20:
					result = true;
					break;
				case 21:
					result = true;
					break;
				}
			}
			return result;
		}

		/// <summary>
		/// Returns 0 and leaves both tare arguments unchanged.
		/// </summary>
		internal static int GetTareDirection(ref double Tare1, ref double Tare2)
		{
			return 0;
		}

		internal static int GetChannelName(int Direction)
		{
			// Bits 5 to 7 hold the channel, so the result ranges from 0 to 7. For example, 0xB3
			// masks to 0xA0, and 0xA0 / 32 gives 5. The quotient is always whole, so Round only
			// converts it.
			return (int)Math.Round((Direction & 0xE0) / 32.0);
		}

		/// <summary>
		/// Writes the primary and secondary direction through the ref arguments. For a code with
		/// bit 0x10 set whose low five bits fall outside 16 to 21, both arguments keep the values
		/// they came in with.
		/// </summary>
		internal static void LoadDirectionType(ref int Direction1, ref int Direction2, int Direction)
		{
			if ((Direction & 0x10) / 16.0 == 0.0)
			{
				// Single-direction codes put the low nibble, 0 to 15, into both outputs.
				Direction1 = (Direction & 0xF);
				Direction2 = (Direction & 0xF);
			}
			else if ((Direction & 0x10) / 16.0 == 1.0)
			{
				// Paired codes give two adjacent directions, with the lowest bit flipping their
				// order. For example, 0xB3 masks to 19 and yields 3 then 2, while 18 yields 2 then
				// 3.
				switch (Direction & 0x1F)
				{
				case 16:
					Direction1 = 0;
					Direction2 = 1;
					break;
				case 17:
					Direction1 = 1;
					Direction2 = 0;
					break;
				case 18:
					Direction1 = 2;
					Direction2 = 3;
					break;
				case 19:
					Direction1 = 3;
					Direction2 = 2;
					break;
				case 20:
					Direction1 = 4;
					Direction2 = 5;
					break;
				case 21:
					Direction1 = 5;
					Direction2 = 4;
					break;
				}
			}
		}
	}
}
