using System.IO;

namespace DataDynamics.SharpUI.Toolbars
{
	internal partial class ImageSerializer
	{
		internal partial class HexImageCodec
		{
			private const string HexDigits = "0123456789ABCDEF";

			/// <summary>
			/// Encodes the bytes of the stream, from its position, as pairs of hex digits, the
			/// reverse of HexToStream. A negative count reads to the end of the stream.
			/// </summary>
			internal static char[] StreamToHexChars(Stream stream, long count)
			{
				if (count < 0)
				{
					count = stream.Length - stream.Position;
				}
				char[] hex = new char[count * 2];
				for (long i = 0; i < count; i++)
				{
					int value = stream.ReadByte();
					if (value < 0)
					{
						char[] shorter = new char[i * 2];
						System.Array.Copy(hex, shorter, shorter.Length);
						return shorter;
					}
					hex[i * 2] = HexDigits[value >> 4];
					hex[i * 2 + 1] = HexDigits[value & 0xF];
				}
				return hex;
			}

			/// <summary>
			/// The name the tool windows use for StreamToHexChars.
			/// </summary>
			internal static char[] StreamToString(Stream stream, long count)
			{
				return StreamToHexChars(stream, count);
			}
		}
	}
}
