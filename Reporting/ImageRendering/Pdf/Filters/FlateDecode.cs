/*
 * Compresses and decompresses byte arrays with SharpZipLib's zlib-format Deflate streams, working
 * wholly in memory.
 */
using System.IO;

using ICSharpCode.SharpZipLib.Zip.Compression;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;

using Telerik.Reporting.ImageRendering.Pdf;

namespace Telerik.Reporting.ImageRendering.Pdf.Filters
{
	/// <summary>
	/// Summary description for FlateDecode.
	/// </summary>
	internal class FlateDecode : Filter
	{
		public override byte[] Encode(byte[] data)
		{
			MemoryStream ms = new MemoryStream();
			// Passing false for noHeader makes the output carry the zlib header and checksum,
			// which the Inflater(false) in Decode expects.
			DeflaterOutputStream c	= new DeflaterOutputStream(ms,new Deflater(Deflater.DEFAULT_COMPRESSION,false));
			c.Write(data,0,data.Length);
			// Finish flushes the last compressed block and trailer without closing the stream, so
			// ms stays usable below.
			c.Finish();
			// Trimming Capacity to Length makes GetBuffer return an array exactly as long as the
			// compressed data, with no unused tail.
			ms.Capacity = (int)ms.Length;
			return ms.GetBuffer();
		}

		public override byte[] Decode(byte[] data, FilterParms parms)
		{
			MemoryStream input	= new MemoryStream(data);
			MemoryStream output	= new MemoryStream();
			InflaterInputStream	c	= new InflaterInputStream(input,new Inflater(false));
  
			int	read;
			byte[] buffer	= new byte[1024 * 32];
			// The stream is read in 32 KB chunks until Read returns 0, because the decompressed
			// size is not known beforehand.
			do
			{
				read = c.Read(buffer,0,buffer.Length);
				if (read > 0) output.Write(buffer,0,read);
			}
			while (read>0);
			c.Close();
			output.Flush();
			if( output.Length >= 0 )
			{
				// Shrinking Capacity to Length makes GetBuffer return exactly the inflated bytes.
				output.Capacity = (int)output.Length;
				return output.GetBuffer();
			}

			return null;
		}
	}
}
