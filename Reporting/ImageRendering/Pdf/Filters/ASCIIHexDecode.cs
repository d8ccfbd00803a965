using System;

using Telerik.Reporting.ImageRendering.Pdf;

namespace Telerik.Reporting.ImageRendering.Pdf.Filters
{
	/// <summary>
	/// Summary description for ASCIIHexDecode.
	/// </summary>
	internal class ASCIIHexDecode : Filter
	{
		/// <summary>
		/// Writes each byte as two uppercase hex digits, high nibble first. For 0xAF the nibble 10
		/// becomes 10 + '7' = 'A' and 15 becomes 'F', so the output is always twice the input
		/// length.
		/// </summary>
		public override byte[] Encode(byte[] data)
		{
			if (data == null)
			{
				throw new ArgumentNullException("data");
			}

			int originalCount = data.Length;
			byte[] result = new byte[2 * originalCount];
			for (int i = 0, n = 0; i < originalCount; i++)
			{
				byte b = data[i];
				result[n++] = (byte)((b >> 4) + ((b >> 4 < 10 ? '0' : '7')));
				result[n++] = (byte)((b & 0xF) + ((b & 0xF) < 10 ? '0' : '7'));
			}

			return result;
		}

		public override byte[] Decode(byte[] data, FilterParms parms)
		{
			if (data == null)
			{
				throw new ArgumentNullException("data");
			}

			data = RemoveWhiteSpace(data);
			
			// Counts only the digits left after white space is removed.
			int count = data.Length;
			
			// if number of bytes is odd - need to patch
			if ((count % 2) == 1)
			{
				// Grows the buffer by one '0' digit so the pairwise loop below never reads past the
				// end and the last digit stays the high nibble.
				count++;
				byte[] unpadded = data;
				data = new byte[count];
				unpadded.CopyTo(data, 0);
				data[count - 1] = (byte)'0';
			}

			// Two digits make one byte, so 7 digits padded to 8 give 4 bytes.
			count >>= 1;

			byte[] result = new byte[count];

			for (int i = 0, input = 0; i < count; i++)
			{
				byte input1 = (byte)char.ToUpperInvariant((char)data[input++]);
				byte input2 = (byte)char.ToUpperInvariant((char)data[input++]);

				result[i] = (byte)((input1 > '9' ? input1 - '7' : input1 - '0') * 0x10 +
									  (input2 > '9' ? input2 - '7' : input2 - '0'));
			}

			return result;
		}
	}
}
