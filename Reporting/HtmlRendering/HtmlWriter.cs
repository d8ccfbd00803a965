/*
 * Writes indented HTML table and div markup by building each opening tag as a string with optional
 * attributes and writing it as one line. Every Open method raises Indent before writing, and every
 * Close method writes before lowering it. Each Open must therefore be paired with its Close to
 * keep later lines at the right depth. Attribute values are inserted verbatim, without HTML
 * encoding, and the writer reports UTF-8 as its encoding.
 */
using System;
using System.IO;
using System.Text;
using System.Web.UI;

namespace Telerik.Reporting.HtmlRendering
{
    /// <summary>
    /// System.Web.UI.HtmlTextWriter offers some functionality that can only be accessed by deriving from it.
    /// HtmlWriter is intended to give all that functionality.
    /// HtmlWriter adds few tag methods.
    /// </summary>
    public class HtmlWriter:HtmlTextWriter
    {
        /// <summary>
        /// Chains to the other constructor with two spaces per indent level.
        /// </summary>
        public HtmlWriter( TextWriter writer, int indent ):this( writer, "  ", indent )
        {
            this.Indent = indent;
        }

        /// <summary>
        /// Returned by the Encoding override in place of the wrapped writer's encoding.
        /// </summary>
        private Encoding encoding = Encoding.UTF8;

        public HtmlWriter( TextWriter writer, string tabString, int indent ): base(writer, tabString )
        {
            this.Indent = indent;
        }

        public override Encoding Encoding
        {
            get
            {
                return this.encoding;
            }
        }

        public void OpenDiv()
        {
            OpenDiv( String.Empty, String.Empty );
        }

        /// <summary>
        /// Raising Indent first makes the opening tag one level deeper than the caller's level;
        /// CloseDiv writes at that same level and then lowers it.
        /// </summary>
        public void OpenDiv( string cssStyle, string cssClass )
        {
            Indent++;
            StringBuilder divBuilder = new StringBuilder();
            divBuilder.Append( "<div" );
            // The test compares string values, so only an empty string skips the attribute; a null
            // still adds style="".
            if( String.Empty != cssStyle )
            {
                AddStyle( cssStyle, ref divBuilder );
            }
            if( String.Empty != cssClass )
            {
                AddClass( cssClass, ref divBuilder );
            }
            divBuilder.Append( ">" );
            // WriteLine ends the tag with a line break, so the next content starts on its own
            // indented line.
            this.WriteLine( divBuilder.ToString() );
        }

        public void CloseDiv()
        {
            this.WriteLine( "</div>" );
            Indent--;
        }

        /// <summary>
        /// Passing -1 for all three numbers leaves out cellspacing, cellpadding and border.
        /// </summary>
        public void OpenTable()
        {
            OpenTable( -1, -1, -1 );
        }

        public void OpenTable( int cellSpacing, int cellPadding, int border )
        {
            OpenTable( cellSpacing,cellPadding,border,string.Empty,string.Empty );
        }

        /// <summary>
        /// The shorter overloads feed into this form; pass String.Empty, not null, for style or
        /// class to leave them out.
        /// </summary>
        public void OpenTable( int cellSpacing, int cellPadding, int border, string style, string cssClassName )
        {
            Indent++;
            StringBuilder tableBuilder = new StringBuilder();
            tableBuilder.Append( "<table" );
            // Any negative number omits its attribute, while 0 is written, e.g. OpenTable(0, 0, 0)
            // gives <table cellspacing="0" cellpadding="0" border="0">.
            if( cellSpacing >= 0 )
            {
                AddCellSpacing( cellSpacing, ref tableBuilder );
            }
            if( cellPadding >= 0 )
            {
                AddCellPadding( cellPadding, ref tableBuilder );
            }
            if( border >= 0 )
            {
                AddBorder( border, ref tableBuilder );
            }
            // Style and class follow the numeric attributes, in that order.
            if( style != String.Empty )
            {
                AddStyle( style, ref tableBuilder );
            }
            if( cssClassName != String.Empty )
            {
                AddClass( cssClassName, ref tableBuilder );
            }
            tableBuilder.Append( ">" );
            this.WriteLine( tableBuilder.ToString() );
        }

        public void CloseTable()
        {
            this.WriteLine( "</table>" );
            Indent--;
        }

        public void OpenRow()
        {
            OpenRow( VAlign.None );
        }

        /// <summary>
        /// Opens a TableRow tag, if vAlign != VAlign.None then the
        /// corresponding VAlign attribute is added.
        /// </summary>
        /// <param name="vAlign">The vertical align.</param>
        public void OpenRow( VAlign vAlign )
        {
            Indent++;
            StringBuilder rowBuilder = new StringBuilder();
            rowBuilder.Append( "<tr" );
            // Relies on the enum order: only values declared after None produce the attribute.
            if( vAlign > VAlign.None )
            {
                AddVAlign( vAlign, ref rowBuilder );
            }
            rowBuilder.Append( ">" );
            this.WriteLine( rowBuilder.ToString() );
        }

        public void CloseRow()
        {
            this.WriteLine( "</tr>" );
            Indent--;
        }

        public void OpenCell()
        {
            OpenCell( String.Empty, String.Empty );
        }

        /// <summary>
        /// Follows the same empty-string rule as OpenDiv: String.Empty leaves out style or class.
        /// </summary>
        public void OpenCell( string cssStyle, string cssClass )
        {
            Indent++;
            StringBuilder cellBuilder = new StringBuilder();
            cellBuilder.Append( "<td" );
            if( String.Empty != cssStyle )
            {
                AddStyle( cssStyle, ref cellBuilder );
            }
            if( String.Empty != cssClass )
            {
                AddClass( cssClass, ref cellBuilder );
            }
            cellBuilder.Append( ">" );
            this.WriteLine( cellBuilder.ToString() );
        }

        /// <summary>
        /// Negative spans omit the attribute; zero or more is written, so a span of 1 still appears
        /// as colspan="1".
        /// </summary>
        public void OpenCell( int colSpan, int rowSpan )
        {
            Indent++;
            StringBuilder cellBuilder = new StringBuilder();
            cellBuilder.Append( "<td" );
            if( colSpan >= 0 )
            {
                AddColSpan( colSpan, ref cellBuilder );
            }
            if( rowSpan >= 0 )
            {
                AddRowSpan( rowSpan, ref cellBuilder );
            }
            cellBuilder.Append( ">" );
            this.WriteLine( cellBuilder.ToString() );
        }

        public void CloseCell()
        {
            this.WriteLine( "</td>" );
            Indent--;
        }

        #region Private implementation

        /// <summary>
        /// Each helper appends one space-prefixed attribute, so the builder can take any
        /// combination of them after the tag name.
        /// </summary>
        private static void AddStyle( string style, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " style=\"{0}\"", style );
        }

        private static void AddClass( string cssClass, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " class=\"{0}\"", cssClass );
        }

        private static void AddCellSpacing( int cellSpacing, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " cellspacing=\"{0}\"", cellSpacing );
        }

        private static void AddCellPadding( int cellPadding, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " cellpadding=\"{0}\"", cellPadding );
        }

        private static void AddBorder( int border, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " border=\"{0}\"", border );
        }

        private static void AddCols( int cols, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " cols=\"{0}\"", cols );
        }

        private static void AddColSpan( int colSpan, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " colspan=\"{0}\"", colSpan );
        }

        private static void AddRowSpan( int rowSpan, ref StringBuilder tagBuilder )
        {
            tagBuilder.AppendFormat( " rowspan=\"{0}\"", rowSpan );
        }

        private static void AddVAlign( VAlign vAlign, ref StringBuilder tagBuilder )
        {
            // The enum is formatted by its member name, so VAlign.top yields valign="top".
            tagBuilder.AppendFormat( " valign=\"{0}\"", vAlign );
        }

        #endregion
    }
}
