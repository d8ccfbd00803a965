/*
 * Base for PDF stream filters that turn data into a stream's encoded form and back, with
 * FilterParms passed when decoding. RemoveWhiteSpace gives subclasses the data without PDF white
 * space.
 */
namespace Telerik.Reporting.ImageRendering.Pdf.Filters
{
    /// <summary>
    /// A PDF stream filter.
    /// </summary>
    internal abstract class Filter
    {
        public abstract byte[] Encode(byte[] data);

        public abstract byte[] Decode(byte[] data, FilterParms parms);

        /// <summary>
        /// The data without PDF white-space bytes.
        /// </summary>
        protected static byte[] RemoveWhiteSpace(byte[] data)
        {
            System.IO.MemoryStream result = new System.IO.MemoryStream(data.Length);
            foreach (byte b in data)
            {
                // These six values are the white-space bytes PDF defines: NUL, tab, line feed,
                // form feed, carriage return and space.
                if (b != 0 && b != 9 && b != 10 && b != 12 && b != 13 && b != 32)
                {
                    result.WriteByte(b);
                }
            }
            return result.ToArray();
        }
    }
}
