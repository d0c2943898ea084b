/*
 * Collects barcode elements from digit strings, alternating widths, bits or base-4 digits into one
 * ordered list, with a separate character output that locking or disabling turns off.
 */
using System.Collections;
using System.Text;

namespace DataDynamics.SharpUI.Input
{
	internal class ElementEncoder
	{
		private bool locked;
		private bool outputEnabled;
		private ArrayList elements;
		private StringBuilder output;

		/// <summary>
		/// Numeric elements use Value and Flag, Binary ones use BitValue, and Base4 ones use
		/// QuadValue.
		/// </summary>
		public struct Element
		{
			public ElementKind Kind { get; set; }
			public int Value { get; set; }
			public bool Flag { get; set; }
			public bool BitValue { get; set; }
			public int QuadValue { get; set; }
		}

		public enum ElementKind
		{
			Numeric = 0,
			Binary,
			Base4,
		}

		public ElementEncoder()
		{
			elements = new ArrayList();
			output = new StringBuilder();
			locked = false;
			outputEnabled = true;
		}

		public string GetOutput()
		{
			return output.ToString();
		}

		private bool HasElements()
		{
			return (elements.Count != 0);
		}

		public bool EncodeDigits(string digits)
		{
			int index = 0;
			int bar   = 0;

			for (int i=0; i<digits.Length; i++)
			{
				char ch = digits[i];
				switch (ch)
				{
					// '0'-'3' give values 0-3 with Flag false, '4' gives 0 with Flag true, and
					// '5'-'8' give 0-3 with Flag true; '6' becomes value 1, flagged.
					case '0': case '1': case '2': case '3':
						index = ch - '0';
						bar = 0;
						break;
					case '4':
						index = 0;
						bar = 1;
						break;
					case '5': case '6': case '7': case '8':
						index = ch - '5';
						bar = 1;
						break;
					default:
						// Stops at the first bad character, leaving the elements already added in
						// the list; the Encode methods below do the same.
						return false;
				}
				Element bcl = new Element();
				bcl.Kind = ElementKind.Numeric;
				bcl.Value = index;
				bcl.Flag = (bar != 0);
				elements.Add(bcl);
			}

			return true;
		}

		public bool EncodeAlternating(string widths)
		{
			int	index = 0;
			// The first flag depends on how many elements exist: with 3, "21" adds values 1 and 0
			// with flags false then true.
			int	bar = ( ( ( elements.Count & 1 ) != 0 ) ? 0 : 1 );

			for( int i = 0; i < widths.Length; i ++ )
			{
				char ch = widths[i];
				switch( widths[i] )
				{
					case '1': case '2': case '3': case '4':
						index = ch - '1';
						break;
					default:
						return false;
				}

				Element bcl = new Element();
				bcl.Kind = ElementKind.Numeric;
				bcl.Value = index;
				bcl.Flag = ( bar != 0 );

				elements.Add(bcl);

				bar ^= 1;
			}
			return true;
		}

		public bool EncodeBits(string bits)
		{
			for( int i = 0; i < bits.Length; i ++)
			{
				Element bcl = new Element();
				bcl.Kind = ElementKind.Binary;

				char ch = bits[i];
				switch( ch )
				{
					case '0':
						bcl.BitValue = false;
						break;
					case '1':
						bcl.BitValue = true;
						break;
					default:
						return false;
				}

				elements.Add(bcl);
			}
			return true;
		}
		public bool EncodeBase4(string base4Digits)
		{
			for(int i = 0; i < base4Digits.Length; i++ )
			{
				Element bcl = new Element();
				bcl.Kind = ElementKind.Base4;

				char ch = base4Digits[i];
				switch( ch )
				{
					case '0': case '1': case '2': case '3':
						bcl.QuadValue = (ch - '0');
						break;
					default:
						return false;
				}

				elements.Add(bcl);
			}
			return true;
		}

		public int GetElementCount()
		{
			return elements.Count;
		}

		public Element GetElement(int index)
		{
			return (Element) elements[index];
		}

		public void AppendChar(char ch)
		{
			// A character is appended only while unlocked and enabled.
			if( !locked && outputEnabled )
				output.Append( ch );
		}

		public bool SetLock( bool bLock )
		{
			// Returns the earlier lock state so a caller can restore it.
			bool bRetVal = locked;
			locked = bLock;

			return bRetVal;
		}

		public void SetOutputEnabled( bool bEnable )
		{
			outputEnabled = bEnable;
		}

	}
}
