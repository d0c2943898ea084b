using System;
using System.Globalization;
using System.Collections;

namespace DataDynamics.SharpUI.Input
{
	/// <summary>
	/// Data structure of a large number.
	/// </summary>
	internal class BigNumber
	{
		/// <summary>
		/// Each chunk holds four decimal digits, least significant chunk first, so 123456789 is
		/// stored as [6789, 2345, 1].
		/// </summary>
		protected const Int32 ChunkBase = 10000;
		#region member variables
		/// <summary>
		/// The sign is kept apart from the chunks, which always hold magnitudes in 0..9999.
		/// </summary>
		protected Boolean IsNegative = false;
		/// <summary>
		/// An empty list prints as "0"; the arithmetic strips leading zero chunks, so a zero result
		/// may also be empty.
		/// </summary>
		protected ArrayList Chunks = new ArrayList();
		#endregion

		#region public constructor/destructor
		/// <summary>
		/// Initialization
		/// </summary>
		public BigNumber()
		{
		}
		/// <summary>
		/// Initialization from string.
		/// </summary>
		/// <param name="val">string value.</param>
		public BigNumber(String val)
		{
			ParseDigits(val);
		}
		/// <summary>
		/// It initialized from 64 bit signed integer type.
		/// </summary>
		/// <param name="val">64bit signed integer value.</param>
		public BigNumber(Int64 val)
		{
			// The do/while always adds at least one chunk, so zero becomes [0] and not an empty
			// list.
			Chunks.Clear();
			IsNegative = (val < 0);
			if (IsNegative)
			{
				// Int64.MinValue has no positive counterpart, so negating it leaves it negative
				// and the chunks come out negative.
				val = -val;
			}
			do
			{
				Chunks.Add((Int32)(val%ChunkBase));
				val /= ChunkBase;
			} while (val != 0);
		}
		#endregion

		#region Clone
		/// <summary>
		/// It returns duplicate of BigNumber instance.
		/// </summary>
		/// <returns>The duplicate of BigNumber instance</returns>
		public virtual Object Clone()
		{
			BigNumber result = new BigNumber();
			result.IsNegative = IsNegative;
			result.Chunks = (System.Collections.ArrayList)Chunks.Clone();
			return result;
		}
		#endregion

		#region Disclosed function
		/// <summary>
		/// Change to passed next step of inside expression in BigNumber instance is the string.
		/// </summary>
		public override String ToString()
		{
			String result = "";

			if (Chunks.Count == 0)
			{
				result = "0";
			}
			else {
				for (Int32 j = 0; j < Chunks.Count-1; j ++)
				{
					// Every chunk below the top one is padded to four digits; 10005 is [5, 1] and
					// prints as "1" + "0005".
					result = ((Int32)Chunks[j]).ToString("d4", CultureInfo.CurrentCulture) + result;
				}
				result = ((Int32)Chunks[Chunks.Count-1]).ToString(CultureInfo.CurrentCulture) + 
					result;
			}
			if (IsNegative)
			
				result = "-" + result;

			return result;
		}

		/// <summary>
		/// Makes to pass a current value.
		/// </summary>
		/// <param name="a">current value BigNumber</param>
		/// <param name="b">The value to add.</param>
		/// <returns>Value after addition BigNumber</returns>
		public static BigNumber AddString(BigNumber a, String b)
		{
			return Add(a, new BigNumber(b));
		}
		/// <summary>
		/// Makes to pass a current value.
		/// </summary>
		/// <param name="a">current value BigNumber</param>
		/// <param name="b">The value to add. (64bit of a signed integer)</param>
		/// <returns>Value after addition BigNumber</returns>
		public static BigNumber AddLong(BigNumber a, Int64 b)
		{
			return Add(a, new BigNumber(b));
		}
		/// <summary>
		/// Makes to pass a current value.
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">The value to add.</param>
		/// <returns>Value after addition</returns>
		public static BigNumber Add(BigNumber a, BigNumber b)
		{
			BigNumber result;
			if (!a.IsNegative && b.IsNegative)
			{
				// The magnitudes are compared with the sign ignored, so 5 + (-3) becomes 5 - 3,
				// and 3 + (-5) becomes -(5 - 3).
				if (Compare(a, b, false) >= 0)
				{
					return sub(a, b);
				}
				else {
					result = sub(b, a);
					result.IsNegative = true;
					return result;
				}
			}
			else if (a.IsNegative && !b.IsNegative)
			{
				// Here a is the negative side: when |a| <= |b| the result is b - |a| and stays
				// non-negative.
				if (Compare(a, b, false) <= 0)
				{
					return sub(b, a);
				}
				else {
					result = sub(a, b);
					result.IsNegative = true;
					return result;
				}
			}
			// With equal signs the magnitudes add and the result takes the shared sign.
			result = AddMagnitudes(a, b);
			result.IsNegative = a.IsNegative;
			return result;
		}
		/// <summary>
		/// It is added from one for a value.
		/// </summary>
		/// <param name="a">value applied</param>
		/// <returns>Value after addition</returns>
		public static BigNumber Increment(BigNumber a)
		{
			return Add(a, new BigNumber(1));
		}

		/// <summary>
		/// It makes to pass from a current value by the specified value.
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">You keep evil value.</param>
		/// <returns>Value after leaving</returns>
		public static BigNumber SubtractString(BigNumber a, String b)
		{
			return Subtract(a, new BigNumber(b));
		}
		/// <summary>
		/// It makes to pass from a current value by the specified value.
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">You keep evil value. (64bit of a signed integer)</param>
		/// <returns>Value after leaving</returns>
		public static BigNumber SubtractLong(BigNumber a, Int64 b)
		{
			return Subtract(a, new BigNumber(b));
		}
		/// <summary>
		/// It makes to pass from a current value by the specified value.
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">You keep evil value.</param>
		/// <returns>Value after leaving</returns>
		public static BigNumber Subtract(BigNumber a, BigNumber b)
		{
			BigNumber result;

			// Opposite signs turn the subtraction into an addition of magnitudes: -3 - 5 = -(3 +
			// 5), and 3 - (-5) = 3 + 5.
			if (a.IsNegative && !b.IsNegative)
			{
				result = AddMagnitudes(a, b);
				result.IsNegative = true;
				return result;
			}
			else if (!a.IsNegative && b.IsNegative)
			{
				return AddMagnitudes(a, b);
			}
			// With equal signs, cmp compares magnitudes; when |a| < |b| the sign flips, so 3 - 5 =
			// -(5 - 3).
			Int32 cmp = Compare(a, b, false);
			if (cmp == 0)
			{
				return new BigNumber(0);
			}
			else if (cmp < 0)
			{
				result = sub(b, a);
				result.IsNegative = !a.IsNegative;
			}
			else {
				result = sub(a, b);
				result.IsNegative = a.IsNegative;
			}

			return result;
		}
		/// <summary>
		/// It is made to decrease by one from a value.
		/// </summary>
		/// <param name="a">value applied</param>
		/// <returns>Value after decrease</returns>
		public static BigNumber Decrement(BigNumber a)
		{
			return Subtract(a, new BigNumber(1));
		}

		/// <summary>
		/// The multiplication of a specification is made to pass
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">It is multiplied.</param>
		/// <returns>Value after a multiplication</returns>
		public static BigNumber MultiplyString(BigNumber a, String b)
		{
			return Multiply(a, new BigNumber(b));
		}
		/// <summary>
		/// The multiplication of a specification is made to pass
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">It is multiplied. (64bit of a signed integer)</param>
		/// <returns>Value after a multiplication</returns>
		public static BigNumber MultiplyLong(BigNumber a, Int64 b)
		{
			return Multiply(a, new BigNumber(b));
		}
		/// <summary>
		/// The multiplication of a specification is made to pass
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">It is multiplied.</param>
		/// <returns>Value after a multiplication</returns>
		public static BigNumber Multiply(BigNumber a, BigNumber b)
		{
			BigNumber result;
			Int32 lenA = a.Chunks.Count;
			Int32 lenB = b.Chunks.Count;
			Int32 lenC = lenA + lenB;

			result = new BigNumber();
			// There is room for lenA + lenB chunks, enough for any product; the unused top chunks
			// are trimmed further down.
			result.Chunks = System.Collections.ArrayList.Repeat(0, lenC);

			Int32 i, j;
			for (i = 0; i < lenB; i ++)
			{
				for (j = 0; j < lenA; j ++)
				{
					// Each partial product is at most 9999 * 9999, which fits in Int32, and the
					// columns are only normalised in the pass below.
					Int32 V = (Int32)b.Chunks[i]*(Int32)a.Chunks[j];
					if (V < ChunkBase)
					{
						result.Chunks[i+j] = (Int32)result.Chunks[i+j] + V;
					}
					else {
						result.Chunks[i+j+1] = (Int32)result.Chunks[i+j+1] + V/ChunkBase;
						result.Chunks[i+j  ] = (Int32)result.Chunks[i+j  ] + V%ChunkBase;
					}
				}
			}
			// This carry pass runs from the low chunk up, so a carry raised in one chunk is
			// settled when its own index is reached. The top chunk never overflows because the
			// product fits in lenC chunks.
			for (i = 0; i < lenC; i ++)
			{
				if ((Int32)result.Chunks[i] >= ChunkBase)
				{
					result.Chunks[i+1] = (Int32)result.Chunks[i+1] + (Int32)result.Chunks[i]/ChunkBase;
					result.Chunks[i  ] = (Int32)result.Chunks[i  ] % ChunkBase;
				}
			}
			// Leading zero chunks are removed; a zero product keeps a single zero chunk.
			i = lenC-1;
			while (i > 0 && (Int32)result.Chunks[i] == 0)
			{
				i --;
				lenC --;
			}
			if (result.Chunks.Count != lenC)
			{
				result.Chunks.RemoveRange(lenC, result.Chunks.Count-lenC);
			}
			// The sign is negative when exactly one operand is negative, unless the product is
			// zero.
			result.IsNegative = !(a.IsNegative == b.IsNegative) && !IsZero(result);
			return result;
		}

		/// <summary>
		/// The quotient of a specification is made to pass
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides.</param>
		/// <returns>It becomes return.</returns>
		public static BigNumber DivideString(BigNumber a, String b)
		{
			return Divide(a, new BigNumber(b));
		}
		/// <summary>
		/// The quotient of a specification is made to pass
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides. (64bit of a signed integer)</param>
		/// <returns>It becomes return.</returns>
		public static BigNumber DivideLong(BigNumber a, Int64 b)
		{
			return Divide(a, new BigNumber(b));
		}
		/// <summary>
		/// The quotient of a specification is made to pass
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides.</param>
		/// <returns>It becomes return.</returns>
		public static BigNumber Divide(BigNumber a, BigNumber b)
		{
			return div(a, b, true);
		}
		/// <summary>
		/// A specification passes and the remainder is obtained.
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides.</param>
		/// <returns>It becomes remainder.</returns>
		public static BigNumber RemainderString(BigNumber a, String b)
		{
			return Remainder(a, new BigNumber(b));
		}
		/// <summary>
		/// A specification passes and the remainder is obtained.
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides. (64bit of a signed integer)</param>
		/// <returns>It becomes remainder.</returns>
		public static BigNumber RemainderLong(BigNumber a, Int64 b)
		{
			return Remainder(a, new BigNumber(b));
		}
		/// <summary>
		/// A specification passes and the remainder is obtained.
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides.</param>
		/// <returns>It becomes remainder.</returns>
		public static BigNumber Remainder(BigNumber a, BigNumber b)
		{
			return div(a, b, false);
		}

		/// <summary>
		/// Inequivalence judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True when they are not an equivalence, however False</returns>
		public static Boolean NotEqualString(BigNumber a, String b)
		{
			return !(Compare(a, new BigNumber(b), true) == 0);
		}
		/// <summary>
		/// Inequivalence judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value. (64bit of a signed integer)</param>
		/// <returns>True when they are not an equivalence, however False</returns>
		public static Boolean NotEqualLong(BigNumber a, Int64 b)
		{
			return !(Compare(a, new BigNumber(b), true) == 0);
		}
		/// <summary>
		/// Inequivalence judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True when they are not an equivalence, however False</returns>
		public static Boolean NotEqual(BigNumber a, BigNumber b)
		{
			return !(Compare(a, b, true) == 0);
		}

		/// <summary>
		/// Equivalent judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True when they are a equivalence, however False</returns>
		public static Boolean EqualString(BigNumber a, String b)
		{
			return Compare(a, new BigNumber(b), true) == 0;
		}
		/// <summary>
		/// Equivalent judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value. (64bit of a signed integer)</param>
		/// <returns>True when they are a equivalence, however False</returns>
		public static Boolean EqualLong(BigNumber a, Int64 b)
		{
			return Compare(a, new BigNumber(b), true) == 0;
		}
		/// <summary>
		/// Equivalent judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True when they are a equivalence, however False</returns>
		public static Boolean Equal(BigNumber a, BigNumber b)
		{
			return Compare(a, b, true) == 0;
		}

		/// <summary>
		/// Size equality judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is more than or equal to the comparative object value.</returns>
		public static Boolean GreaterOrEqualString(BigNumber a, String b)
		{
			return Compare(a, new BigNumber(b), true) >= 0;
		}
		/// <summary>
		/// Size equality judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value. (64bit of a signed integer)</param>
		/// <returns>True is returned when the current value is more than or equal to the comparative object value.</returns>
		public static Boolean GreaterOrEqualLong(BigNumber a, Int64 b)
		{
			return Compare(a, new BigNumber(b), true) >= 0;
		}
		/// <summary>
		/// Size equality judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is more than or equal to the comparative object value.</returns>
		public static Boolean GreaterOrEqual(BigNumber a, BigNumber b)
		{
			return Compare(a, b, true) >= 0;
		}

		/// <summary>
		/// The size equal judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is less than or equal to the comparative object value.</returns>
		public static Boolean LessOrEqualString(BigNumber a, String b)
		{
			return Compare(a, new BigNumber(b), true) <= 0;
		}
		/// <summary>
		/// The size equal judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value. (64bit of a signed integer)</param>
		/// <returns>True is returned when the current value is less than or equal to the comparative object value.</returns>
		public static Boolean LessOrEqualLong(BigNumber a, Int64 b)
		{
			return Compare(a, new BigNumber(b), true) <= 0;
		}
		/// <summary>
		/// The size equal judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is less than or equal to the comparative object value.</returns>
		public static Boolean LessOrEqual(BigNumber a, BigNumber b)
		{
			return Compare(a, b, true) <= 0;
		}

		/// <summary>
		/// The large judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is larger than the comparative object value.</returns>
		public static Boolean GreaterString(BigNumber a, String b)
		{
			return Compare(a, new BigNumber(b), true) > 0;
		}
		/// <summary>
		/// The large judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value. (64bit of a signed integer)</param>
		/// <returns>True is returned when the current value is larger than the comparative object value.</returns>
		public static Boolean GreaterLong(BigNumber a, Int64 b)
		{
			return Compare(a, new BigNumber(b), true) > 0;
		}
		/// <summary>
		/// The large judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is larger than the comparative object value.</returns>
		public static Boolean Greater(BigNumber a, BigNumber b)
		{
			return Compare(a, b, true) > 0;
		}

		/// <summary>
		/// The small judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is smaller than the comparative object value.</returns>
		public static Boolean LessString(BigNumber a, String b)
		{
			return Compare(a, new BigNumber(b), true) < 0;
		}
		/// <summary>
		/// The small judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value. (64bit of a signed integer)</param>
		/// <returns>True is returned when the current value is smaller than the comparative object value.</returns>
		public static Boolean LessLong(BigNumber a, Int64 b)
		{
			return Compare(a, new BigNumber(b), true) < 0;
		}
		/// <summary>
		/// The small judgment
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <returns>True is returned when the current value is smaller than the comparative object value.</returns>
		public static Boolean Less(BigNumber a, BigNumber b)
		{
			return Compare(a, b, true) < 0;
		}

		/// <summary>
		/// It converts the standard Int64 data type into the BigNumber data type.
		/// </summary>
		/// <param name="val">Value to convert.</param>
		/// <returns>The substance after conversion</returns>
		public static BigNumber FromLong(Int64 val)
		{
			return new BigNumber(val);
		}
		/// <summary>
		/// It converts the standard String data type into the BigNumber data type.
		/// </summary>
		/// <param name="val">Value to convert.</param>
		/// <returns>The substance after conversion</returns>
		public static BigNumber FromString(String val)
		{
			return new BigNumber(val);
		}
		/// <summary>
		/// It converts the BigNumber data type into the String data type.
		/// </summary>
		/// <param name="val">Value to convert.</param>
		/// <returns>The substance after conversion</returns>
		public static String ToText(BigNumber val)
		{
			return val.ToString();
		}
		/// <summary>
		/// The BigNumber data type is converted into the standard Int64 data type.
		/// </summary>
		/// <param name="val">Value to convert.</param>
		/// <returns>The substance after conversion</returns>
		public static Int64 ToLong(BigNumber val)
		{
			Int64 result = 0;
			// Chunks are folded in from the most significant one; if result cannot be multiplied
			// back and divided back to the same value, the shift by 10000 has overflowed Int64.
			for (Int32 i = val.Chunks.Count-1; i >= 0; i --)
			{
				Int64 last = result;
				result *= BigNumber.ChunkBase;
				if (last != result/BigNumber.ChunkBase)
				{
					throw new BigNumberException(DisplayMode.Overflow);
				}
				result += (Int32)val.Chunks[i];
				// Adding a chunk can carry past Int64.MaxValue, which shows up here as a negative
				// value.
				if (result < 0)
				{
					throw new BigNumberException(DisplayMode.Overflow);
				}
			}
			if (val.IsNegative)
				result = -result;
			return result;
		}

		#endregion
		#region Implementation of Equals function when overriding it in order to compare the substance.
		/// <summary>
		/// Determines whether the specified System::Object instance is similar to the current exemplar.
		/// </summary>
		/// <param name="obj">System::Object which indicates wanting to compare with the current exemplar to decide</param>
		/// <returns>True when the System::Object which is passed by the argument and the current exemplar is in equality. (Other than False)</returns>
		public override Boolean Equals(object obj)
		{
			return base.Equals(obj);
		}
		/// <summary>
		/// Address hash value
		/// </summary>
		/// <returns>hash value</returns>
		public override int GetHashCode()
		{
			return base.GetHashCode();
		}
		#endregion

		#region private member function
		/// <summary>
		/// It is the initialization from string
		/// </summary>
		/// <param name="val">string value</param>
		protected void ParseDigits(String val)
		{
			Chunks.Clear();
			Int32 length = val.Length;
			Int32 MAX_D = 1000;
			if (length > 0)
			{
				// Only a leading '-' sets the sign; a '+' counts as a non-digit.
				Int32 beginIndex = (val[0] == '-') ? 1: 0;
				if (beginIndex == 1)
				{
					IsNegative = true;
				}
				// Leading zeros are skipped so that they do not make extra zero chunks.
				for ( ; beginIndex < length && val[beginIndex] == '0'; beginIndex ++)
					continue;
				Int32 sum = 0;
				Int32 index = 1;
				// The digits are read from the right, so chunks fill from the least significant
				// end; index is the place value within the chunk, 1, 10, 100, 1000.
				for (Int32 i = length-1; i >= beginIndex; i --)
				{
					Char ch = val[i];
					if (ch >= '0' && ch <= '9')
					{
						// A chunk is pushed only once a fifth digit arrives, so the last chunk is
						// pushed after the loop, even when it is 0.
						if (index > MAX_D)
						{
							Chunks.Add(sum);
							index = 1;
							sum = 0;
						}
						sum += (ch-'0')*index;
						index *= 10;
					}
					else {
						// A non-digit throws away everything to its right, so only the digits to
						// its left are kept.
						Chunks.Clear();
						index = 1;
						sum = 0;
					}
				}
				Chunks.Add(sum);
			}
		}
		#endregion

		#region protected static method
		/// <summary>
		/// Numerical comparison
		/// </summary>
		/// <param name="a">current value</param>
		/// <param name="b">Comparative object value</param>
		/// <param name="flg">Direction setting of symbol</param>
		/// <returns>a &gt; b is 1, however when it is Zero when a == b, -1 -&gt; a &lt; b</returns>
		protected static Int32 Compare(BigNumber a, BigNumber b, Boolean flg)
		{
			// When flg is false only the magnitudes are compared; when true, the signs decide
			// first and a shared negative sign reverses the result.
			Boolean isMinus = false;
			if (flg)
			{
				isMinus = a.IsNegative;
				if (a.IsNegative && !b.IsNegative)
				{
					return -1;
				}
				else if (!a.IsNegative && b.IsNegative)
				{
					return 1;
				}
			}
			Int32 lenA = a.Chunks.Count;
			Int32 lenB = b.Chunks.Count;
			// This relies on there being no leading zero chunks: more chunks then means a larger
			// magnitude.
			if (lenA > lenB) 
			{ 
				return (isMinus) ? -1 : 1; 
			}
			else if (lenA < lenB) 
			{ 
				return (isMinus) ? 1 : -1; 
			}
			else {
				for (Int32 i = lenA-1; i >= 0; i--) 
				{
					if ((Int32)a.Chunks[i] > (Int32)b.Chunks[i]) 
					{ 
						return (isMinus) ? -1 : 1; 
					}
					else if ((Int32)a.Chunks[i] < (Int32)b.Chunks[i]) 
					{ 
						return (isMinus) ? 1 : -1; 
					}
				}
			}
			return 0;
		}

		/// <summary>
		/// Addition
		/// </summary>
		/// <param name="a">BigNumber value to add</param>
		/// <param name="b">It is BigNumber value of the addition side.</param>
		/// <returns>It becomes value after addition.</returns>
		protected static BigNumber AddMagnitudes(BigNumber a, BigNumber b)
		{
			Int32 carry = 0;
			Int32 i, s;
			Int32 lenA = a.Chunks.Count;
			Int32 lenB = b.Chunks.Count;
			BigNumber result = new BigNumber();

			// The loop goes on while carry is non-zero, so 9999 + 1 gives [0, 1]. Signs are
			// ignored, and the result starts non-negative.
			for (i = 0; i < lenA || i < lenB || carry != 0; i ++)
			{
				s = carry;
				carry = 0;
				if (i < lenA)
				{
					s += (Int32)a.Chunks[i];
				}
				if (i < lenB)
				{
					s += (Int32)b.Chunks[i];
				}
				if (s >= BigNumber.ChunkBase)
				{
					carry = s/BigNumber.ChunkBase;
					s %= BigNumber.ChunkBase;
				}
				result.Chunks.Add(s);
			}
			return result;
		}

		/// <summary>
		/// Leaving in addition for vector
		/// </summary>
		/// <param name="a">Leave object BigNumber value of the side</param>
		/// <param name="b">BigNumber value which is multiplied in order to leave</param>
		/// <returns>Value after leaving BigNumber</returns>
		private static BigNumber sub(BigNumber a, BigNumber b)
		{
			// The caller must make sure |a| >= |b|; the difference is worked out on a copy of a,
			// borrowing chunk by chunk.
			BigNumber result = (BigNumber)a.Clone();
			Int32 i;
			Int32 lenA = a.Chunks.Count;
			Int32 lenB = b.Chunks.Count;
			for (
				i = 0;
				i < lenA || i < lenB;
				i ++)
			{
				// A chunk that went negative from a borrow, with nothing left to subtract, is set
				// to 9999 and the borrow moves up a chunk.
				if ((Int32)result.Chunks[i] < 0)
				{
					result.Chunks[i] = 9999;
					result.Chunks[i+1] = (Int32)result.Chunks[i+1] - 1;
				}
				if (i < lenB)
				{
					// When the digit is too small it borrows 10000 from the next chunk; with |a|
					// >= |b| there is always a higher chunk to borrow from.
					if ((Int32)result.Chunks[i] < (Int32)b.Chunks[i])
					{
						result.Chunks[i+1] = (Int32)result.Chunks[i+1] - 1;
						result.Chunks[i  ] = (Int32)result.Chunks[i] + 10000;
					}
					result.Chunks[i] = (Int32)result.Chunks[i] - (Int32)b.Chunks[i];
				}
			}
			// Leading zero chunks are removed so that Compare can keep judging size by chunk
			// count; an equal difference leaves a single zero chunk.
			i = lenA-1;
			while (i > 0 && (Int32)result.Chunks[i] == 0)
			{
				i --;
				lenA --;
			}
			if (result.Chunks.Count != lenA)
			{
				result.Chunks.RemoveRange(lenA, result.Chunks.Count-lenA);
			}

			return result;
		}
		private static Boolean IsZero(BigNumber a)
		{
			foreach (Object chunk in a.Chunks)
			{
				if ((Int32)chunk != 0)
				{
					return false;
				}
			}
			return true;
		}
		/// <summary>
		/// It does division. The amount (when the value of flg is true) or the remainder (flg False) is returned.
		/// </summary>
		/// <param name="a">It is divided.</param>
		/// <param name="b">It divides.</param>
		/// <param name="flg">Whether to obtain the division amount (True) or to obtain the remainder is specified (False).</param>
		/// <returns>The quotient or the remainder.</returns>
		private static BigNumber div(BigNumber a, BigNumber b, Boolean flg)
		{
			// This is long division on magnitudes: c collects the quotient and d is the remainder
			// as it shrinks. When b is zero, vB is 0 and vA / vB throws.
			BigNumber c = new BigNumber(0);
			BigNumber d = (BigNumber)a.Clone();
			BigNumber numD = null;
			BigNumber V;
			Int32 lenA;
			Int32 lenB = b.Chunks.Count;
			Int32 posBA;
			Int32 posBB;
			Int64 vA;
			Int64 vB = 0;
			Int32 i;
			posBA = 0;
			i = lenB-1;
			vB = 0;
			// vB is taken from the top two chunks of the divisor (at most eight digits), and posBB
			// is the index of the chunk just below them.
			while (i >= 0 && posBA < 2)
			{
				vB = vB * ChunkBase + (Int32)b.Chunks[i];
				i --;
				posBA ++;
			}
			posBB = i+1;

			while (Compare(b, d, false) <= 0)
			{
				lenA = d.Chunks.Count;
				posBA = 0;
				i = lenA-1;
				vA = 0;
				// Just enough top chunks of d are gathered for vA to reach vB; posBA then marks
				// where the gathered chunks end, so the trial quotient is scaled by 10000 to the
				// power posBA - posBB.
				while (i >= 0 && vA < vB)
				{
					vA = vA * ChunkBase + (Int32)d.Chunks[i];
					i --;
					posBA ++;
				}
				posBA = i+1;
				vA /= vB;
				if (posBA > posBB)
				{
					numD = new BigNumber(vA.ToString() + new String('0', ((posBA-posBB)*4)));
				}
				else {
					numD = new BigNumber(vA);
				}
				// The trial quotient can come out too large because the divisor was cut to its top
				// chunks, so it is stepped down until numD * b <= d.
				while (Compare(d, V = Multiply(numD, b), false) < 0)
				{
					numD = Decrement(numD);
				}
				d = sub(d, V);
				c = AddMagnitudes(c, numD);
			}
			BigNumber result = (flg) ? c : d;
			// The quotient is negative when the signs differ, the remainder takes the sign of the
			// dividend, and a zero result is never negative.
			result.IsNegative = ((flg) ? !(a.IsNegative == b.IsNegative) : a.IsNegative) && !IsZero(result);

			return result;
		}
		#endregion

	}
}
