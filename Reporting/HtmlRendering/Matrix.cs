/*
 * Lays out a report section's visible items as an HTML table. The distinct left, right, top and
 * bottom edges of the items, plus the section's edges, cut the section into a grid, and each item
 * sits in the cell at its top-left corner. Empty cells covered by an item are hidden, each item's
 * cell spans the hidden cells under it, and runs of remaining empty cells in a row merge into one.
 * Init runs these steps in that order because each builds on the state left by the ones before.
 * Render then writes spacer sizing cells followed by the rows.
 */
using System;
using System.Collections;
using System.Drawing;
using Telerik.Reporting.Drawing;
using Telerik.Reporting.Processing;
using Telerik.Reporting.Interfaces.Rendering;

namespace Telerik.Reporting.HtmlRendering
{
    internal class Matrix
    {
        ReportSectionBase section;
        MatrixRowCollection rows;
        /// <summary>
        /// Holds the visible items, keyed by their top-left pixel Point.
        /// </summary>
        Hashtable reportItemsByLocation;
        MatrixCellCollection itemCells;
        /// <summary>
        /// Sorted distinct x and y grid boundaries in pixels, including 0 and the section's width
        /// or height.
        /// </summary>
        int[] hArray;
        int[] vArray;

        public Matrix( ReportSectionBase section )
        {
            this.section = section;
            Init();
        }

        void Init()
        {
            rows = new MatrixRowCollection();
            reportItemsByLocation = new Hashtable();
            itemCells = new MatrixCellCollection();
            LoadCoordArrays();
            LoadMatrix();
            CalculateEatenCells();
            CalculateSpans();
            MergeDummyCells();
        }

        public MatrixRowCollection Rows
        {
            get
            {
                return rows;
            }
            set
            {
                rows = value;
            }
        }

        /// <summary>
        /// Example: an item at x 0 with width 100 and columns starting at 0, 50 and 100 takes the
        /// hidden cell at 50 but stops at 100, which is not inside 0+100, giving colspan 2.
        /// </summary>
        void CalculateSpans()
        {
            foreach( MatrixCell cell in itemCells )
            {
                MatrixRow row = cell.Parent;
                int y = Rows.IndexOf( row );
                int x = row.Cells.IndexOf( cell );
                int nX = x; int nY = y;
                int colSpan = 1; int rowSpan = 1;
                // Counts the hidden cells to the right that lie within this item's width, so cells
                // under another item are not taken; the rowspan loop below counts downward in the
                // same column within its height.
                while( ++nX < row.Cells.Count && !row.Cells[nX].Render && row.Cells[nX].Location.X < cell.Location.X + cell.ReportItem.Width.Pixels )
                {
                    colSpan++;
                }
                while( ++nY < Rows.Count && !Rows[nY].Cells[x].Render && Rows[nY].Cells[x].Location.Y < cell.Location.Y + cell.ReportItem.Height.Pixels )
                {
                    rowSpan++;
                }
                cell.Colspan = colSpan;
                cell.Rowspan = rowSpan;
            }
        }

        /// <summary>
        /// Returns the index of the next rendered cell without an item after index, or the last
        /// index when none follows.
        /// </summary>
        static int GetFirstDummyAfterIndex( int index, MatrixRow row )
        {
            int i = index;
            while( i + 1 < row.Cells.Count )
            {
                i++;
                if( row.Cells[i].ReportItem == null && row.Cells[i].Render )
                {
                    break;
                }
            }
            return i;
        }

        /// <summary>
        /// Scanning starts at -1 so the first search begins at cell 0, and it stops once a merge
        /// has moved the index to the row's end. Example: cells [item, empty, empty, item, empty]
        /// merge cell 2 into cell 1, then cell 4 stands alone and the index reaches 5.
        /// </summary>
        void MergeDummyCells()
        {
            foreach( MatrixRow row in rows )
            {
                int columnIndex = -1;
                while( columnIndex < row.Cells.Count )
                {
                    columnIndex = GetFirstDummyAfterIndex( columnIndex, row );
                    MergeHorizontalDummyCells( ref columnIndex, row );
                }
            }
        }

        /// <summary>
        /// Each following rendered empty cell adds one to the first cell's colspan and is hidden;
        /// the index ends on the first cell that stops the run, or at the row's end.
        /// </summary>
        static void MergeHorizontalDummyCells( ref int columnIndex, MatrixRow row )
        {
            if( columnIndex < row.Cells.Count )
            {
                MatrixCell cell = row.Cells[ columnIndex ];
                while ( ++columnIndex < row.Cells.Count && row.Cells[columnIndex].Render && row.Cells[columnIndex].ReportItem == null )
                {
                    cell.Colspan++;
                    row.Cells[columnIndex].Render = false;
                }
            }
        }

        /// <summary>
        /// Returns true when any visible item's rectangle overlaps the cell;
        /// Rectangle.IntersectsWith needs a shared area, so an item that only touches the cell's
        /// edge does not count.
        /// </summary>
        bool IsInsideItem( MatrixCell matrixCell )
        {
            bool res = false;
            foreach( ReportItem ri in reportItemsByLocation.Values )
            {
                Point ptRi = new Point( ri.Left.Pixels, ri.Top.Pixels );
                System.Drawing.Size sizeRi = new System.Drawing.Size( ri.Width.Pixels, ri.Height.Pixels );
                Rectangle rectRI = new Rectangle( ptRi, sizeRi );
                if( rectRI.IntersectsWith( new Rectangle( matrixCell.Location, matrixCell.Size ) ) )
                {
                    res = true;
                }
            }
            return res;
        }

        /// <summary>
        /// Only cells without an item are tested, so an item's own cell stays rendered while the
        /// cells its area covers are hidden for CalculateSpans to absorb.
        /// </summary>
        void CalculateEatenCells()
        {
            for( int rowIndex = 0; rowIndex < Rows.Count; rowIndex++ )
            {
                MatrixRow row = Rows[rowIndex];
                for( int cellIndex = 0; cellIndex < row.Cells.Count; cellIndex++ )
                {
                    MatrixCell cell = row.Cells[cellIndex];
                    if( cell.ReportItem == null )
                    {
                        if( IsInsideItem( cell ) )
                        {
                            cell.Render = false;
                        }
                    }
                }
            }
        }

        void LoadMatrix()
        {
            // Builds one row per pair of neighbouring y boundaries and one cell per pair of x
            // boundaries: hArray [0, 50, 100, 200] gives three cells per row, 50, 50 and 100 px
            // wide.
            for( int j = 0; j < vArray.Length - 1; j++ )
            {
                MatrixRow row = new MatrixRow();
                for( int i = 0; i < hArray.Length - 1; i++ )
                {
                    Point loc = new Point( hArray[i], vArray[j] );
                    System.Drawing.Size size = new System.Drawing.Size( hArray[i + 1] - hArray[i], vArray[j + 1] - vArray[j] );
                    MatrixCell cell = new MatrixCell( row, loc, size );
                    if( reportItemsByLocation[ loc ] != null )
                    {
                        ReportItem ri = reportItemsByLocation[ loc ] as ReportItem;
                        cell.ReportItem = ri;
                        itemCells.Add( cell );
                    }
                    row.Cells.Add( cell );
                }
                Rows.Add( row );
            }
        }

        void LoadCoordArrays()
        {
            ReportItemBase.ItemCollection items = section.Items;
            ArrayList h = new ArrayList();
            ArrayList v = new ArrayList();
            h.Add( 0 ); v.Add( 0 );
            foreach( ReportItem item in items )
            {
                if( !item.Visible ) continue;
                int left = item.Left.Pixels;
                int right = item.Left.Pixels + item.Width.Pixels;
                int top = item.Top.Pixels;
                int bottom = item.Top.Pixels + item.Height.Pixels;
                Point loc = new Point( left, top );
                // Hashtable.Add throws on a repeated key, so an item with the same top-left as an
                // earlier one is skipped together with its edges, and the empty catch moves on to
                // the next item.
                try
                {
                    reportItemsByLocation.Add( loc, item );
                    if( !h.Contains( left ) )
                    {
                        h.Add( left );
                    }
                    if( !h.Contains( right ) )
                    {
                        h.Add( right );
                    }
                    if( !v.Contains( top ) )
                    {
                        v.Add( top );
                    }
                    if( !v.Contains( bottom ) )
                    {
                        v.Add( bottom );
                    }
                }
                catch( Exception )
                {
                }
            }
            // The section's far edges close the grid, so trailing space becomes cells too.
            if( !h.Contains( section.Width.Pixels ) )
            {
                h.Add( section.Width.Pixels );
            }
            if( !v.Contains( section.Height.Pixels ) )
            {
                v.Add( section.Height.Pixels );
            }
            hArray = new int[h.Count];
            vArray = new int[v.Count];
            int k = 0;
            foreach( object i in h )
            {
                hArray[k++] = (int)i;
            }
            k = 0;
            foreach( object i in v )
            {
                vArray[k++] = (int)i;
            }
            // Edges are collected in item order, so sorting is what makes neighbouring entries
            // bound one cell.
            System.Array.Sort( hArray ); System.Array.Sort( vArray );
        }

        public void Render( HtmlRenderingContext context )
        {
            // The first row holds zero-height cells carrying each column's width through CSS
            // classes, and each later row opens with a zero-width cell carrying that row's height.
            context.HtmlWriter.OpenDiv();
            string className = StyleAdapter.GetCssClass( section.Style, context.StyleManager );
            context.HtmlWriter.OpenTable( 0, 0, 0, string.Empty, className );
            context.HtmlWriter.OpenRow();
            className = StyleAdapter.GetCssClass( 0, 0, context.StyleManager );
            context.HtmlWriter.OpenCell( String.Empty, className );
            context.HtmlWriter.CloseCell();
            // Column widths come from the first row, since every row has the same cells.
            foreach( MatrixCell cell in Rows[0].Cells )
            {
                className = StyleAdapter.GetCssClass( cell.Width, -1, context.StyleManager );
                context.HtmlWriter.OpenCell( String.Empty, className );
                context.HtmlWriter.CloseCell();
            }
            context.HtmlWriter.CloseRow();
            foreach( MatrixRow row in this.rows )
            {
                context.HtmlWriter.OpenRow( VAlign.top );
                className = StyleAdapter.GetCssClass( 0, row.Cells[0].Height, context.StyleManager );
                context.HtmlWriter.OpenCell( String.Empty, className );
                context.HtmlWriter.CloseCell();
                foreach( MatrixCell cell in row.Cells )
                {
                    // Hidden cells are skipped entirely; a cell spanning them fills their place in
                    // the table.
                    if( cell.Render )
                    {
                        if( cell.ReportItem != null )
                        {
                            context.HtmlWriter.OpenCell( cell.Colspan, cell.Rowspan );
                            context.Render( cell.ReportItem );
                            context.HtmlWriter.CloseCell();
                        }
                        else
                        {
                            context.HtmlWriter.OpenCell( cell.Colspan, cell.Rowspan );
                            context.HtmlWriter.CloseCell();
                        }
                    }
                }
                context.HtmlWriter.CloseRow();
            }
            context.HtmlWriter.CloseTable();
            context.HtmlWriter.CloseDiv();
        }
    }
}
