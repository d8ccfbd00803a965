/*
 * Holds one TrueType table-directory record, read as a 4-byte tag, checksum, offset and length, 16
 * bytes in total.
 */
namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
	/// <summary>
	/// Summary description for DirectoryEntry.
	/// </summary>
	internal class DirectoryEntry
	{
		public string tag;
		public uint checkSum;
		public int offset;
		public uint length;

		public void Read(FontProgram program)
		{
			// The read order follows the directory record layout, and each read advances the
			// program's cursor.
			tag = program.ReadTag();
			checkSum = program.ReadULong();
			offset = program.ReadLong();
			length = program.ReadULong();
		}
	}
}
