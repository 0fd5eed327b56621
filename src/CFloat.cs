/*
 * Splits an IEEE 754 binary floating-point value into its sign, biased exponent and fraction
 * fields, and rebuilds a double or decimal from those fields. A constructor taking a format sets
 * the field widths, the bias and the fraction scale. The double and float constructors chain to it
 * and then extract the fields from the raw bits. The static GetDoubleValue and GetDecimalValue
 * overloads apply the normal, subnormal and special-value formulas, and the instance overloads
 * pass the stored fields to them.
 */
using Microsoft.VisualBasic;
using System;
using System.Diagnostics;
namespace Torlafen.Net
{
	public class CFloat
	{

		#region "Simple Properties"

		/// <summary>
		/// Each member's value equals the total bit width of its format.
		/// </summary>
		public enum EFloatType
		{
			Half = 16,
			Single = 32,
			Double = 64,
			Extended = 80,
			Quad = 128
		}
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private bool _IsNegative;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ushort _Exponent;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ulong _Fraction;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ushort _ExponentBias;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private byte _TotalBits;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private byte _ExponentBits;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private byte _TopFractionBitIndex;

		/// <summary>
		/// 2 to the power of the fraction width, so Fraction / FractionBase is the fractional part
		/// in [0, 1).
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private ulong _FractionBase;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private string _Hex;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private EFloatType _FloatType;

		public bool IsNegative => _IsNegative;
		public ushort Exponent => _Exponent;
		public ulong Fraction => _Fraction;
		public ushort ExponentBias => _ExponentBias;
		public byte TotalBits => _TotalBits;
		public byte ExponentBits => _ExponentBits;
		public byte TopFractionBitIndex => _TopFractionBitIndex;
		public ulong FractionBase => _FractionBase;
		public string Hex => _Hex;

		public static void TestAdd()
		{
			// Both literals are nonzero, so both message boxes appear.
			double d = -5.551115123125783E-17;
			if (d != 0d)
			{
				Interaction.MsgBox("It will goes here!");
			}

			float v = 2.9802322E-08f;
            if (v != 0f)
			{
				Interaction.MsgBox("It will goes here!");
            }

        }

		public static void Test(double x)
		{
			if (x > 0.0d)
			{
				Interaction.MsgBox("X > 0");
			}
			else if (x == 0.0d)
			{
				Interaction.MsgBox("X = 0");
			}
			else if (x < 0.0d)
			{
				Interaction.MsgBox("X < 0");
			}
			else
			{
				// Reached for NaN, because every ordered comparison with NaN is false.
				Interaction.MsgBox("This is a possible case! What is the value of X hear?");
			}
		}
		public static void Test(float x)
		{
			if (x > 0.0f)
			{
				Interaction.MsgBox("X > 0");
			}
			else if (x == 0.0f)
			{
				Interaction.MsgBox("X = 0");
			}
			else if (x < 0.0f)
			{
				Interaction.MsgBox("X < 0");
			}
			else
			{
				Interaction.MsgBox("This is a possible case! What is the value of X hear?");
			}
		}

		public EFloatType FloatType => _FloatType;

		#endregion "Simple Properties"

		public CFloat(EFloatType vFloatType)
		{
			switch (vFloatType)
			{
				case EFloatType.Half:
					{
						this._TotalBits = 16;
						this._ExponentBits = 5;
						this._ExponentBias = 15;
						break;
					}
				case EFloatType.Single:
					{
						this._TotalBits = 32;
						this._ExponentBits = 8;
						this._ExponentBias = 127;
						break;
					}
				case EFloatType.Double:
					{
						this._TotalBits = 64;
						this._ExponentBits = 11;
						this._ExponentBias = 1023;
						break;
					}
				case EFloatType.Extended:
					{
						this._TotalBits = 80;
						this._ExponentBits = 15;
						this._ExponentBias = 16383;
						break;
					}
				case EFloatType.Quad:
					{
						this._TotalBits = 128;
						this._ExponentBits = 15;
						this._ExponentBias = 16383;
						break;
					}
			}
			// The fraction width is whatever is left after the sign bit and the exponent: a double
			// gives 64 - 11 - 1 = 52.
			this._TopFractionBitIndex = checked((byte)(this.TotalBits - this.ExponentBits - 1));
			this._FractionBase = (ulong)(1UL << this.TopFractionBitIndex);
		}

		protected static double GetDoubleValue(bool IsNegative, ushort Exponent, ulong Fraction, ushort ExponentBias, ulong FractionBase)
		{
			if (Exponent == 0)
			{
            // Denormalized float
				if (new decimal(Fraction) == 0M)
				{
					// Zero keeps its sign, so -0.0 and 0.0 stay distinct.
					return IsNegative ? -0.0d : 0.0d;
				}
				else
				{
					double DenormFraction = (double)Fraction / (double)FractionBase;
					// Subnormals have no implicit leading 1 and use the fixed exponent 1 - bias;
					// for a double this is 2^-1022 * f.
					return (IsNegative ? -1 : 1) * Math.Pow(2, (double)(1 - ExponentBias)) * DenormFraction;
				}
			}
			else if (Exponent == 2 * ExponentBias + 1)
			{
            // Infinity or NaN float
				if (new decimal(Fraction) == 0M)
				{
					return IsNegative ? Double.NegativeInfinity : Double.PositiveInfinity;
				}
				else
				{
					return Double.NaN;
				}
			}
			else
			{
            // Normalized float
				double f = (double)Fraction / (double)FractionBase;
				// Example for 1.0 as a double: exponent 1023 and fraction 0 give 1 * 2^0 * (1 + 0)
				// = 1.
				return (IsNegative ? -1 : 1) * Math.Pow(2, (double)(Exponent - ExponentBias)) * (1 + f);
			}
		}

		public override string ToString()
		{
			return base.ToString();
		}

		protected static decimal GetDecimalValue(bool IsNegative, ushort Exponent, ulong Fraction, ushort ExponentBias, ulong FractionBase)
		{
            decimal DecValue;

			if (Exponent == 0)
			{
            // Denormalized float
				if (new decimal(Fraction) == 0M)
				{
					DecValue = 0M;
				}
				else
				{
					// Subnormal magnitudes are far below the smallest nonzero decimal, so they
					// throw rather than round to zero.
					throw new System.OverflowException();
				}
			}
			else if (Math.Abs(Exponent - ExponentBias) > 95)
			{
            // Infinity or NaN float
				throw new System.OverflowException();
			}
			else
			{
            // Normalized float
				decimal DecFraction = decimal.Divide(new decimal(Fraction), new decimal(FractionBase));
				// The power of two is computed as a double and then converted to decimal, so the
				// result can carry double rounding.
				DecValue = decimal.Multiply(decimal.Multiply(IsNegative ? decimal.MinusOne : decimal.One, new decimal(Math.Pow(2.0d, (double)(Exponent - ExponentBias)))), decimal.Add(decimal.One, DecFraction));
			}

			return DecValue;
		}

		public double GetDoubleValue()
		{
			return GetDoubleValue(this.IsNegative, this.Exponent, this.Fraction, this.ExponentBias, this.FractionBase);
		}

		public CFloat(double Value) : this(CFloat.EFloatType.Double)
		{
			byte[] TempBytes = BitConverter.GetBytes(Value);
			ulong TempLong = BitConverter.ToUInt64(TempBytes, 0);
			_FloatType = CFloat.EFloatType.Double;
			_IsNegative = unchecked((TempLong >> (TotalBits - 1)) != 0UL);
			// Shifting left by 12 and then right by 12 clears the sign and exponent, keeping the
			// low 52 fraction bits.
			_Fraction = unchecked((ulong)(TempLong << ExponentBits + 1 >> ExponentBits + 1));
			// Shifting left by 1 drops the sign, and shifting right by 53 leaves the 11 exponent
			// bits.
			_Exponent = unchecked((ushort)(TempLong << 1 >> TopFractionBitIndex + 1));
			// Gives the raw bit pattern in hexadecimal, for example 3FF0000000000000 for 1.0.
			_Hex = Conversion.Hex(TempLong);
		}
		public CFloat(float Value) : this(CFloat.EFloatType.Single)
		{
			byte[] TempBytes = BitConverter.GetBytes(Value);
			uint TempInt = BitConverter.ToUInt32(TempBytes, 0);
			_FloatType = CFloat.EFloatType.Single;
			_IsNegative = unchecked((TempInt >> (TotalBits - 1)) != 0U);
			// The shifts act on the 32-bit uint before widening, so shifting left and then right
			// by 9 keeps the 23 fraction bits.
			_Fraction = unchecked((ulong)(TempInt << ExponentBits + 1 >> ExponentBits + 1));
			// Shifting left by 1 and then right by 24 leaves the 8 exponent bits of the single.
			_Exponent = unchecked((ushort)(TempInt << 1 >> TopFractionBitIndex + 1));
			_Hex = Conversion.Hex(TempInt);
		}

		public decimal GetDecimalValue()
		{
			return GetDecimalValue(this.IsNegative, this.Exponent, this.Fraction, this.ExponentBias, this.FractionBase);
		}
	}
}
