using Telerik.Reporting.ImageRendering.Pdf.Drawing;

namespace Telerik.Reporting.ImageRendering.Pdf.Fonts.TrueType
{
    /// <summary>
    /// The font tables FontProgram loads; only the fields that are read are parsed.
    /// </summary>
    internal class CMapTable
    {
        public CMapTable(FontProgram program)
        {
        }
    }

    internal class MaximumProfileTable
    {
        public ushort numGlyphs;

        public MaximumProfileTable(FontProgram program)
        {
            // numGlyphs follows the 4-byte version.
            program.SeekOffset(4);
            this.numGlyphs = program.ReadUShort();
        }
    }

    internal class FontHeaderTable
    {
        public FontHeaderTable(FontProgram program)
        {
        }
    }

    internal class HorizontalHeaderTable
    {
        public ushort numberOfHMetrics;

        public HorizontalHeaderTable(FontProgram program)
        {
            // numberOfHMetrics is the last field, 34 bytes into the table.
            program.SeekOffset(34);
            this.numberOfHMetrics = program.ReadUShort();
        }
    }

    internal class OS2Table
    {
        public OS2Table(FontProgram program)
        {
        }
    }

    internal class PostScriptTable
    {
        public PostScriptTable(FontProgram program)
        {
        }
    }

    /// <summary>
    /// The key FontDescriptorStock shares descriptors by: fonts with the same base font are equal.
    /// </summary>
    internal sealed class FontDescriptorInfo
    {
        private string baseFont;

        public FontDescriptorInfo(PdfFont font)
        {
            this.baseFont = font.BaseFont;
        }

        public override bool Equals(object obj)
        {
            FontDescriptorInfo other = obj as FontDescriptorInfo;
            return null != other && other.baseFont == this.baseFont;
        }

        public override int GetHashCode()
        {
            return this.baseFont.GetHashCode();
        }
    }

    internal class TrueTypeDescriptor
    {
        private FontProgram program;

        public TrueTypeDescriptor(PdfFont font)
        {
            this.program = new FontProgram(font.GdiFont);
        }
    }
}
